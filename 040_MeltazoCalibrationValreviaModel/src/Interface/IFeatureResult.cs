using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.Model.Interface
{
    /// <summary>
    /// Generic result of value detailing a level of warning
    /// </summary>
    public interface IFeatureResult
    {
        /// <summary>
        /// Status records the level found when the value is tested. IsValid is a separate flag from
        /// Status.
        /// </summary>
        bool IsValid { get; set; }
        string Name { get; set; }
        FeatureStatus Status { get; set; }
        Measurement Value { get; set; }
    }
}
