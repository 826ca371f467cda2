namespace Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models {
    using System;
    using System.Diagnostics.CodeAnalysis;


    /// <summary>
    /// Represents an environmental sensor reading.
    /// </summary>
    [Serializable]
    [SuppressMessage("StyleCop.CSharp.MaintainabilityRules", "SA1402:FileMayOnlyContainASingleClass")]
    public class SensorReading : SensorReading<double>, IReading {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of <see cref="SensorReading" />.
        /// </summary>
        public SensorReading()
            : this(Double.NaN) {
        }

        /// <summary>
        /// Initializes a new instance of <see cref="SensorReading" />.
        /// </summary>
        /// <param name="value">
        /// The value of the reading.
        /// </param>
        public SensorReading(double value)
            : this(value, 0) {
        }

        /// <summary>
        /// Initializes a new instance of <see cref="SensorReading" />.
        /// </summary>
        /// <param name="value">
        /// The value of the reading.
        /// </param>
        /// <param name="status">
        /// The sensor status.
        /// </param>
        public SensorReading(double value, SensorStatus status)
            : base(value, (int) status) {
        }

        /// <summary>
        /// Initializes a new instance of <see cref="SensorReading" />.
        /// </summary>
        /// <param name="value">
        /// The value of the reading.
        /// </param>
        /// <param name="status">
        /// 0 indicates good, nonzero indicates bad.
        /// </param>
        public SensorReading(double value, int status)
            : base(value, status) {
        }

        /// <summary>
        /// Initializes a new instance of <see cref="SensorReading" />.
        /// </summary>
        /// <param name="sensorName">
        /// The unique sensor name where known, null otherwise.
        /// </param>
        /// <param name="value">
        /// The value of the reading.
        /// </param>
        /// <param name="status">
        /// 0 indicates good, nonzero indicates bad.
        /// </param>
        public SensorReading(string sensorName, double value, int status)
            : this(sensorName, value, status, null) {
        }

        /// <summary>
        /// Initializes a new instance of <see cref="SensorReading" />.
        /// </summary>
        /// <param name="sensorName">
        /// The unique sensor name where known, null otherwise.
        /// </param>
        /// <param name="value">
        /// The value of the reading.
        /// </param>
        /// <param name="status">
        /// 0 indicates good, nonzero indicates bad.
        /// </param>
        /// <param name="unit">
        /// The unit of measure for the reading.
        /// </param>
        public SensorReading(string sensorName, double value, int status, string unit)
            : base(sensorName, value, status, unit) {
        }

        /// <summary>
        /// Initializes a new instance of <see cref="SensorReading" />.
        /// </summary>
        /// <param name="sensorName">
        /// The unique sensor name where known, null otherwise.
        /// </param>
        /// <param name="value">
        /// The value of the reading.
        /// </param>
        /// <param name="status">
        /// The status of the sensor.
        /// </param>
        /// <param name="unit">
        /// The unit of measure for the reading.
        /// </param>
        public SensorReading(string sensorName, double value, SensorStatus status, string unit)
            : base(sensorName, value, (int) status, unit) {
        }
        #endregion
        #region Properties

        /// <summary>
        /// Gets the status where 0 indicates good and nonzero indicates bad.
        /// </summary>
        public SensorStatus SensorStatus {
            get {return ToSensorStatus(this.Status);}
        }
        #endregion

        #region Methods
        /// <summary>
        /// A constant representing the value for <i>NULL</i> (no value specified) sensor readings.
        /// </summary>
        public static readonly SensorReading Null = new SensorReading("Null", Double.NaN, 1);

        /// <summary>
        /// The <see cref="ToSensorStatus" /> overload takes a raw `int` value and converts it into the equivalent <see cref="SensorStatus" /> value.
        /// </summary>
        /// <param name="status">
        /// The <see langword = "int" /> value to convert into a <see cref="SensorStatus" /> value.
        /// </param>
        /// <returns>
        /// The converted <see cref="SensorStatus" /> value corresponding to the raw `int` value passed in to it.
        /// </returns>
        /// <remarks>
        /// <para>
        /// At present the reason that any given environmental sensor reading is invalid (i.e. a non-zero as opposed to a 0 status reading) is not known. As such, the current implementation of this method makes the conversion irrespective of whether the status value is a valid enum value or not. i.e. it doesn't check for validity
        /// </para>
        /// </remarks>
        public static SensorStatus ToSensorStatus(int status) {
            // Any int is cast without a check, so undefined values come through as unnamed
            // SensorStatus values.
            return (SensorStatus) status;
        }

        /// <summary>
        /// Clones this instance.
        /// </summary>
        /// <returns>
        /// A new instance.
        /// </returns>
        public virtual IReading Clone() {
            // This returns the non-generic IReading and keeps the derived type. Validity is again
            // recomputed from Status.
            return new SensorReading(this.SensorName, this.ValueOf, this.Status, this.Unit);
        }
        #endregion
   }
}
