/*
 * A named feature with tolerances keyed by level. CreateNewTolerance makes a tolerance for a
 * level, and TestFeature grades a result into a FeatureStatus.
 */
using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Model.Constants;

namespace Meltazo.Calibration.Valrevia.Model.Interface
{
    public interface IFeatureSpecification
    {
        string DataType { get; set; }
        string Name { get; set; }
        IDictionary<string, ITolerance> Tolerances { get; }
        object Value { get; }
        ITolerance CreateNewTolerance(string level);
        FeatureStatus TestFeature(IFeatureResult result);
    }
}
