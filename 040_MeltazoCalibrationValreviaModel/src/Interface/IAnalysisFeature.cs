/*
 * Read-only view of a named measurement from an analysis.
 */
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.Model.Interface
{
    public interface IAnalysisFeature
    {
        string Name { get; }
        Measurement Value { get; }
    }
}
