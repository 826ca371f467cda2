namespace Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models {
    /// <summary>
    /// Declares constants to use for specific sensor names.
    /// </summary>
    public class SensorNames {
        /// <summary>
        /// Air humidity sensor.
        /// </summary>
        public const string AirHumidity = "AirHumidity";

        /// <summary>
        /// Air pressure sensor.
        /// </summary>
        public const string AirPressure = "AirPressure";

        /// <summary>
        /// Air temperature sensor.
        /// </summary>
        public const string AirTemperature = "AirTemperature";

        /// <summary>
        /// Material temperature sensor.
        /// </summary>
        public const string MaterialTemperature = "MaterialTemperature";

        /// <summary>
        /// Material sensor one.
        /// </summary>
        public const string MaterialTemperature1 = "MaterialTemperature1";

        /// <summary>
        /// Material sensor two.
        /// </summary>
        public const string MaterialTemperature2 = "MaterialTemperature2";

        /// <summary>
        /// Material sensor three.
        /// </summary>
        public const string MaterialTemperature3 = "MaterialTemperature3";

        /// <summary>
        /// Partial pressure of water vapour.
        /// </summary>
        public const string PartialPressureOfWaterVapor = "PartialPressureOfWaterVapor";

        /// <summary>
        /// Initializes a new instance of <see cref="SensorNames"/> class.
        /// </summary>
        protected SensorNames() {
        }
    }
}
