namespace Meltazo.Calibration.Sensors
{
    /// <summary>
    /// Strings that represent the names information about units that environmental measurements.
    /// </summary>
    /// <remarks>
    /// This class serves as a list of strings that most devices use. However, users should not assume that all devices
    /// support all units.
    /// </remarks>
    /// <seealso cref="EnvironmentalRecord"/>
    /// <seealso cref="SensorNames"/>
    /// <seealso cref="SensorReading"/>
    /// <seealso cref="SensorReading{T}"/>
    public class UnitNames
    {
        /// <summary>
        /// Degrees celsius unit type (SI).
        /// </summary>
        public const string Celsius = "Celsius";

        /// <summary>
        /// Pascal unit type (SI).
        /// </summary>
        public const string Pascal = "Pascal";

        /// <summary>
        /// Relative humidity unit type.
        /// </summary>
        public const string RelativeHumidity = "RelativeHumidity";

        /// <summary>
        /// Metres unit type (SI).
        /// </summary>
        public const string Metres = "metres";

        /// <summary>
        /// Radians unit type (SI).
        /// </summary>
        public const string Radians = "radians";

        /// <summary>
        /// Prevents a default instance of the <see cref="UnitNames"/>
        /// class from being created.
        /// </summary>
        protected UnitNames()
        {
        }
    }
}
