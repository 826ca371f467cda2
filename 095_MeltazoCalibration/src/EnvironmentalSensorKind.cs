namespace Meltazo.Calibration
{
    namespace Compensation
    {
        /// <summary>
        /// Specifies a type of environmental sensor.
        /// </summary>
        public enum EnvironmentalSensorKind
        {
            /// <summary>
            /// An air temperature sensor.
            /// </summary>
            AirTemperatureSensor = 0,
            /// <summary>
            /// An air pressure sensor.
            /// </summary>
            AirPressureSensor = 1,
            /// <summary>
            /// An air humidity sensor.
            /// </summary>
            AirHumiditySensor = 2,
            /// <summary>
            /// A material temperature sensor.
            /// </summary>
            MaterialTemperatureSensor = 3,
        }
    }
}
