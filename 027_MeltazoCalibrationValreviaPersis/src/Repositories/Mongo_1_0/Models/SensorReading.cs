namespace Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models {
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.Text;


    /// <summary>
    /// Represents an environmental sensor reading.
    /// </summary>
    /// <typeparam name="T">
    /// The data type of the reading.
    /// </typeparam>
    [Serializable]
    [SuppressMessage("StyleCop.CSharp.MaintainabilityRules", "SA1402:FileMayOnlyContainASingleClass")]
    public class SensorReading<T> : Reading<T> {
        #region Fields

        private readonly string m_sensorName;
        private readonly int m_status;
        private readonly string m_unit;
        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of <see cref="SensorReading{T}" />.
        /// </summary>
        /// <param name="value">
        /// The value of the reading.
        /// </param>
        /// <param name="status">
        /// 0 indicates good, nonzero indicates bad.
        /// </param>
        public SensorReading(T value, int status)
            : this(null, value, status) {
        }

        /// <summary>
        /// Initializes a new instance of <see cref="SensorReading{T}" />.
        /// </summary>
        /// <param name="name">
        /// The unique sensor name where known, null otherwise.
        /// </param>
        /// <param name="value">
        /// The value of the reading.
        /// </param>
        /// <param name="status">
        /// 0 indicates good, nonzero indicates bad.
        /// </param>
        public SensorReading(string name, T value, int status)
            : this(name, value, status, null) {
        }

        /// <summary>
        /// Initializes a new instance of <see cref="SensorReading{T}" />.
        /// </summary>
        /// <param name="sensorName">
        /// The unique sensor name if known, otherwise null.
        /// </param>
        /// <param name="value">
        /// User settable value for the reading.
        /// </param>
        /// <param name="status">
        /// 0 indicates good, nonzero indicates bad.
        /// </param>
        /// <param name="unit">
        /// The unit of measure for the reading.
        /// </param>
        public SensorReading(string sensorName, T value, int status, string unit)
            : base(value, status == 0) {
            // Validity passed to the base is derived as status == 0. Any non-zero status, negative
            // values included, marks the reading invalid.
            this.m_sensorName = sensorName;
            this.m_status = status;
            this.m_unit = unit;
        }

        /// <summary>
        /// Initializes a new instance of <see cref="SensorReading{T}" />.
        /// </summary>
        /// <param name="sensorName">
        /// The unique sensor name if known, otherwise null.
        /// </param>
        /// <param name="value">
        /// User settable value for the reading.
        /// </param>
        /// <param name="isValid">
        /// Sets whether the reading is valid or not.
        /// </param>
        /// <param name="status">
        /// 0 indicates good, nonzero indicates bad.
        /// </param>
        /// <param name="unit">
        /// The unit of measure for the reading.
        /// </param>
        public SensorReading(string sensorName, T value, bool isValid, int status, string unit)
            : base(value, isValid) {
            // Here validity and status are independent, so a reading can be valid with a non-zero
            // status, or the reverse.
            this.m_sensorName = sensorName;
            this.m_status = status;
            this.m_unit = unit;
        }
        #endregion

        #region Properties

        /// <summary>
        /// Gets the unique sensor name.
        /// </summary>
        public string SensorName {
            get {return this.m_sensorName;}
        }

        /// <summary>
        /// Gets the status where 0 indicates good and nonzero indicates bad.
        /// </summary>
        public int Status {
            get {return this.m_status;}
        }

        /// <summary>
        /// Gets the unit of measure for the reading where known, null otherwise.
        /// </summary>
        public string Unit {
            get {return this.m_unit;}
        }
        #endregion

        #region Public Methods
        /// <summary>
        /// Clones this instance.
        /// </summary>
        /// <returns>
        /// A new instance.
        /// </returns>
        public override IReading<T> Clone() {
            // Clone copies every field, so validity is kept as it is even when it disagrees
            // with Status.
            return (IReading<T>)this.MemberwiseClone();
        }

        /// <summary>
        /// Indicates whether the current object is equal to another object of the same type.
        /// </summary>
        /// <param name="other">
        /// An object to compare with this object.
        /// </param>
        /// <returns>
        /// <see langword="true" /> if the current object is equal to the <paramref name="other" /> parameter;
        /// otherwise, <see langword="false" />.
        /// </returns>
        public bool Equals(SensorReading<T> other) {
            // A null other reaches base.Equals before any field of other is read. The null case
            // therefore depends on how the base handles null.
            if (!base.Equals(other)) {
                return false;
            }

            if (!this.m_status.Equals(other.m_status)) {
                return false;
            }

            // Sensor names are compared ordinally and case-sensitively. CompareOrdinal treats two
            // nulls as equal.
            if (string.CompareOrdinal(this.m_sensorName, other.SensorName) != 0) {
                return false;
            }

            if (this.m_unit == null) {
                return other.m_unit == null;
            }

            // The unit comparison is ordinal. A null unit equals only another null unit, not an
            // empty one.
            return this.m_unit.Equals(other.m_unit);
        }

        /// <summary>
        /// Determines whether the specified object is equal to the current object.
        /// </summary>
        /// <param name="obj">
        /// The object to compare with the current object. 
        /// </param>
        /// <returns>
        /// <see langword="true" /> if the specified object is equal to the current object; otherwise, <see langword="false" />.
        /// </returns>
        public override bool Equals(object obj) {
            return this.Equals(obj as SensorReading<T>);
        }

        /// <summary>
        /// Serves as a hash function for a particular type.
        /// </summary>
        /// <returns>
        /// A hash code for the current <see cref="T:System.Object" />.
        /// </returns>
        public override int GetHashCode() {
            // Null and empty names or units both add nothing to the hash. This is consistent with
            // Equals, because equal readings always have equal strings.
            int code = base.GetHashCode();
            code = code ^ this.m_status.GetHashCode();
            code = string.IsNullOrEmpty(this.m_sensorName) ? code : code ^ this.m_sensorName.GetHashCode();
            return string.IsNullOrEmpty(this.m_unit) ? code : code ^ this.m_unit.GetHashCode();
        }

        /// <summary>
        /// Returns a <see cref="T:System.String" /> that represents the current <see cref="T:System.Object" />.
        /// </summary>
        /// <returns>
        /// A <see cref="T:System.String" /> that represents the current <see cref="T:System.Object" />.
        /// </returns>
        public override string ToString() {
            StringBuilder sb = new StringBuilder();

            if (!string.IsNullOrEmpty(this.SensorName)) {
                sb.Append("Name: " + this.SensorName);
                sb.Append(Environment.NewLine);
            }

            sb.Append(base.ToString());
            sb.Append(Environment.NewLine);

            if (!string.IsNullOrEmpty(this.Unit)) {
                sb.Append("Units: " + this.Unit);
                sb.Append(Environment.NewLine);
            }

            // Status is formatted with the current culture, so ToString output varies by machine
            // locale and should not be parsed back.
            sb.Append("SensorStatus: " + this.Status.ToString(CultureInfo.CurrentCulture));

            return sb.ToString();
        }
        #endregion
    }
}
