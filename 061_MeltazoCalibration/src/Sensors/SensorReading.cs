using System;
using System.Globalization;
using System.Text;
using Meltazo.Calibration.Properties;
using Meltazo.Calibration.Utility;

namespace Meltazo.Calibration.Sensors
{
    /// <summary>
    /// A thread safe value of a sensor output.
    /// </summary>
    /// <typeparam name="T">The type of the sensor measurement.</typeparam>
    /// <threadsafety instance="true"/>
    [Serializable]
    public class SensorReading<T> : Reading<T>
    {
        /// <summary>
        /// The reading status.
        /// </summary>
        private readonly int m_status;

        /// <summary>
        /// The name of the sensor.
        /// </summary>
        private readonly string m_sensorName;

        /// <summary>
        /// The Units of the reading.
        /// </summary>
        private readonly string m_unit;

        /// <param name="value">The value of the reading.</param>
        /// <param name="status">The status of the reading.</param>
        public SensorReading(T value, int status) : this(null, value, status)
        {
        }

        /// <param name="name">The sensor that the reading was taken from.</param>
        /// <param name="value">The value of the reading.</param>
        /// <param name="status">The status of the reading.</param>
        public SensorReading(string name, T value, int status) : this(name, value, status, null)
        {
        }

        /// <param name="sensorName">The sensor that the reading was taken from.</param>
        /// <param name="value">The value of the reading.</param>
        /// <param name="status">The status of the reading.</param>
        /// <param name="unit">The unit of the reading.</param>
        public SensorReading(string sensorName, T value, int status, string unit) : base(value, status == 0)
        {
            // Only status 0 counts as valid in this constructor; any other code, including flag
            // bits, marks the reading invalid.
            m_sensorName = sensorName;
            m_status = status;
            m_unit = unit;
        }

        /// <param name="sensorName">The sensor that the reading was taken from.</param>
        /// <param name="value">The value of the reading.</param>
        /// <param name="isValid">If the reading is valid or not.</param>
        /// <param name="status">The status of the reading.</param>
        /// <param name="unit">The unit of the reading.</param>
        public SensorReading(string sensorName, T value, bool isValid, int status, string unit)
            : base(value, isValid)
        {
            // Here validity comes from isValid alone and may disagree with the status code.
            m_sensorName = sensorName;
            m_status = status;
            m_unit = unit;
        }

        /// <summary>
        /// Clone <see langword="this" /> instance of <see cref="SensorReading{T}"/> and return the new, deep copied, instance.
        /// </summary>
        /// <returns>
        /// The cloned instance <see cref="SensorReading{T}"/>.
        /// </returns>
        public override IReading<T> Clone()
        {
            return new SensorReading<T>(SensorName, ValueOf, Valid, Status, Unit);
        }

        /// <summary>
        /// Gets the status of the reading.
        /// </summary>
        public int Status
        {
            get
            {
                return m_status;
            }
        }

        /// <summary>
        /// Gets the name of the sensor the reading case from.
        /// </summary>
        public string SensorName
        {
            get
            {
                return m_sensorName;
            }
        }

        /// <summary>
        /// Gets the unit of the reading.
        /// </summary>
        public string Unit
        {
            get
            {
                return m_unit;
            }
        }

        /// <summary>
        /// Indicates whether the current object is equal to another object of the same type.
        /// </summary>
        /// <param name="other">The object to compare.</param>
        /// <returns> True if the objects are equal; otherwise false.</returns>
        public bool Equals(SensorReading<T> other)
        {
            // Null falls through to the base comparison; the later member accesses assume that it
            // rejects null.
            if (!base.Equals(other))
            {
                return false;
            }

            if (!m_status.Equals(other.m_status))
            {
                return false;
            }

            // Ordinal, case-sensitive comparison; two null names compare as equal.
            if (string.CompareOrdinal(m_sensorName, other.SensorName) != 0)
            {
                return false;
            }

            // A unit that is null and one that is empty are not equal, although the hash treats
            // them alike.
            if (m_unit == null)
            {
                return other.m_unit == null;
            }

            return m_unit.Equals(other.m_unit);
        }

        /// <summary>
        /// Determines whether the specified <see cref="T:System.Object"/> is equal to the current <see cref="T:System.Object"/>.
        /// </summary>
        /// <returns>
        /// true if the specified <see cref="T:System.Object"/> is equal to the current <see cref="T:System.Object"/>; otherwise, false.
        /// </returns>
        /// <param name="obj">
        /// The <see cref="T:System.Object"/> to compare with the current <see cref="T:System.Object"/>.
        /// </param>
        public override bool Equals(object obj)
        {
            return Equals(obj as SensorReading<T>);
        }

        /// <summary>
        /// Provides hashing algorithms for generic collections.
        /// </summary>
        /// <returns>A hashcode.</returns>
        public override int GetHashCode()
        {
            int hashCode = base.GetHashCode() ^ m_status.GetHashCode();

            // Null and empty names hash the same, which is consistent with Equals: unequal objects
            // may share a hash.
            hashCode = string.IsNullOrEmpty(m_sensorName) ? hashCode : hashCode ^ m_sensorName.GetHashCode();
            return string.IsNullOrEmpty(m_unit) ? hashCode : hashCode ^ m_unit.GetHashCode();
        }

        /// <summary>
        /// Gets the values of the reading as a user readable string.
        /// </summary>
        /// <returns>Returns the values of the object as a string.</returns>
        public override string ToString()
        {
            StringBuilder stringBuilder = new StringBuilder();

            // Name and unit lines appear only when set; status is always printed, in the current
            // culture.
            if (!string.IsNullOrEmpty(SensorName))
            {
                stringBuilder.Append("Name: " + SensorName);
                stringBuilder.Append(Environment.NewLine);
            }

            stringBuilder.Append(base.ToString());
            stringBuilder.Append(Environment.NewLine);

            if (!string.IsNullOrEmpty(Unit))
            {
                stringBuilder.Append("Units: " + Unit);
                stringBuilder.Append(Environment.NewLine);
            }

            // The last line has no trailing newline.
            stringBuilder.Append("SensorStatus: " + Status.ToString(CultureInfo.CurrentCulture));

            return stringBuilder.ToString();
        }
    }
}
