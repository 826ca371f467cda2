/*
 * Exposes the available dimensions as a dictionary keyed by string name.
 */
using System.Collections.Generic;

namespace Meltazo.Calibration.Valrevia.LorveVik.Interface
{
    public interface IDimensionCatalog
    {
        IDictionary<string, IDimension> Dimensions { get; }
    }
}
