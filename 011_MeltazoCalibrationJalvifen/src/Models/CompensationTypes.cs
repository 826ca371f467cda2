namespace Meltazo.Calibration.Jalvifen.Models
{
    /// <summary>
    /// This class is used to store strings which represent the different
    /// types of measurements which can be used with a compenstion policy.
    /// </summary>
    public sealed class CompensationTypes
    {

        public const string AirTemperature = "AirTemperature";
        public const string MaterialTemperature = "MaterialTemperature";
        public const string PartialPressureOfWaterVapor = "PartialPressureOfWaterVapor";
        public const string AirPressure = "AirPressure";

        private CompensationTypes()
        {
        }
    }
}
