using System;
using Meltazo.Calibration.Properties;
using Meltazo.Calibration.Sensors;
using Meltazo.Calibration.Utility;

namespace Meltazo.Calibration.Laser
{
    /// <summary>
    /// A thread safe value of a Laser sensor output.
    /// </summary>
    /// <threadsafety instance="true"/>
    [Serializable]
    public class LaserSensorReading : SensorReading<double>, IReading, IReading<double>
    {
        /// <summary>
        /// An instance of <see cref="LaserSensorReading"/> that represents a reading that is not yet available.
        /// </summary>
        /// <remarks>
        /// This static allows users to use a common, thread-safe instance to represent that a reading is not
        /// available, allowing returned readings to conform to a known state, which then can be checked without
        /// error-prone and complicated use of exceptions.
        /// </remarks>
        /// <seealso cref="System.Double.NaN"/>
        /// <seealso cref="LaserErrorStatus.NotAvailable"/>
        public static readonly LaserSensorReading Null = new LaserSensorReading("Null", double.NaN, 256);

        /// <summary>
        /// Initializes a new instance of the <see cref="LaserSensorReading"/> class.
        /// </summary>
        /// <remarks>
        /// Usage Notes: Since <see cref="Double.NaN"/> is a double precison floating point number, it is not the same as the <see cref="Null"/> static instance of <see cref="LaserSensorReading"/>.
        /// </remarks>
        /// <seealso cref="Double.NaN"/>
        /// <seealso cref="Null"/>
        public LaserSensorReading() : this(double.NaN)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="LaserSensorReading"/> class.
        /// </summary>
        /// <param name="value">Sensor value.</param>
        /// <remarks>
        /// The status is set to <see cref="LaserErrorStatus.None"/>
        /// </remarks>
        public LaserSensorReading(double value)
            : base(value, 0)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="LaserSensorReading"/> class.
        /// </summary>
        /// <param name="value">Sensor value.</param>
        /// <param name="status">The status of the impending reading.</param>
        public LaserSensorReading(double value, LaserErrorStatus status)
            : base(value, (int)status)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="LaserSensorReading"/> class.
        /// </summary>
        /// <param name="value">Sensor value.</param>
        /// <param name="status">The status of the impending reading.</param>
        public LaserSensorReading(double value, int status) : base(value, status)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="LaserSensorReading"/> class.
        /// </summary>
        /// <param name="sensorName">The sensor the reading was taken from.</param>
        /// <param name="value">Sensor value.</param>
        /// <param name="status">The status of the impending reading.</param>
        public LaserSensorReading(string sensorName, double value, int status) : base(sensorName, value, status)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="LaserSensorReading"/> class.
        /// </summary>
        /// <param name="sensorName">The sensor the reading was taken from.</param>
        /// <param name="value">Sensor value.</param>
        /// <param name="status">The status of the impending reading.</param>
        /// <param name="unit">Magnitude of the value, eg. mm, deg C, Pa, etc.</param>
        public LaserSensorReading(string sensorName, double value, int status, string unit)
            : base(sensorName, value, status, unit)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="LaserSensorReading"/> class.
        /// </summary>
        /// <param name="sensorName">The sensor the reading was taken from.</param>
        /// <param name="value">Sensor value.</param>
        /// <param name="status">The status of the impending reading.</param>
        /// <param name="unit">Magnitude of the value, eg. mm, deg C, Pa, etc.</param>
        public LaserSensorReading(string sensorName, double value, LaserErrorStatus status, string unit)
            : base(sensorName, value, (int)status, unit)
        {
        }

        /// <summary>
        /// Gets a value indicating the status the Laser Sensor took the reading with.
        /// </summary>
        /// <returns>The <see cref="LaserErrorStatus"/> value the Laser Sensor took the reading with.</returns>
        public LaserErrorStatus SensorStatus
        {
            // A raw cast with no range check, unlike SensorReading.ToSensorStatus; undefined codes
            // pass through unchanged.
            get
            {
                return ToSensorStatus(Status);
            }
        }

        /// <summary>
        /// Returns a value indicating whether the reading is valid.
        /// </summary>
        /// <returns><see langword="true"/> if the reading is valid; otherwise <see langword="false"/>.</returns>
        /// <seealso cref="Meltazo.Calibration.Utility.Reading{T}.IsValid()"/>
        protected override bool IsValid()
        {
            // Replaces the base rule that treats only status 0 as valid, so statuses without
            // NotReady bits are valid even when nonzero.
            return (SensorStatus & LaserErrorStatus.NotReady) == 0;
        }

        /// <summary>
        /// Sensor reading statuses encode sensor status as well as the success of a taking a specific measurement, or
        /// signals a limitation with the sensor in general.
        /// </summary>
        /// <param name="status">The Laser Sensor's status.</param>
        /// <returns>
        /// A <see cref="LaserErrorStatus"/> 
        /// that represents the <paramref name="status"/> of the Laser Sensor's reading status.
        /// </returns>
        public static LaserErrorStatus ToSensorStatus(int status)
        {
            // Never throws; every integer maps to a LaserErrorStatus value.
            return (LaserErrorStatus)status;
        }

        /// <summary>
        /// Clone <see langword="this" /> instance of <see cref="LaserSensorReading"/> and return the new, deep copied, instance.
        /// </summary>
        /// <returns>
        /// The cloned instance <see cref="LaserSensorReading"/>.
        /// </returns>
        public virtual IReading Clone()
        {
            // Keeps the name, value, status and unit, so IsValid gives the same answer in the
            // clone.
            return new LaserSensorReading(SensorName, ValueOf, Status, Unit);
        }
    }
}
