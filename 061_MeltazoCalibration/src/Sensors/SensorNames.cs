namespace Meltazo.Calibration.Sensors
{
    /// <summary>
    /// Strings that represent the names of environmental values returned by a device.
    /// </summary>
    /// <remarks>
    /// This class serves as a list of strings that most devices use. However, users should not assume that all devices
    /// support all queries, or that a device will only return values indicated here.
    /// </remarks>
    /// <seealso cref="SensorReading{T}"/>
    /// <seealso cref="SensorReading"/>
    /// <seealso cref="EnvironmentalRecord"/>
    public class SensorNames
    {
        /// <summary>
        /// These strings are dictionary keys in EnvironmentalRecord; renaming one breaks lookups
        /// made through the named properties.
        /// </summary>
        public const string AirTemperature = "AirTemperature";
        public const string AirPressure = "AirPressure";
        public const string AirHumidity = "AirHumidity";
        public const string PartialPressureOfWaterVapor = "PartialPressureOfWaterVapor";
        /// <summary>
        /// The numbered material temperature names are distinct keys, not aliases of
        /// MaterialTemperature.
        /// </summary>
        public const string MaterialTemperature = "MaterialTemperature";
        public const string MaterialTemperature1 = "MaterialTemperature1";
        public const string MaterialTemperature2 = "MaterialTemperature2";
        public const string MaterialTemperature3 = "MaterialTemperature3";
        /// <summary>
        /// Names specific to the XM-60 launch and receiver units.
        /// </summary>
        public const string XM60LaunchTemperature = "XM60LaunchTemperature";
        public const string XM60ReceiverTemperature = "XM60ReceiverTemperature";

        /// <summary>
        /// Prevents a default instance of the <see cref="SensorNames"/> class from being created.
        /// </summary>
        protected SensorNames()
        {
        }
    }
}
