namespace Meltazo.Calibration.Sensors
{
    using System;
    using Meltazo.Calibration.Properties;
    using Meltazo.Calibration.Utility;

    /// <summary>
    /// A thread safe value of a Sensor output.
    /// </summary>
    /// <seealso cref="SensorReading{T}"/>
    /// <threadsafety instance="true"/>
    [Serializable]
    public class SensorReading : SensorReading<double>, IReading, IReading<double>
    {
        /// <summary>
        /// An instance of <see cref="SensorReading"/> that represents a reading that is not yet available.
        /// </summary>
        /// <remarks>
        /// This static allows users to use a common, thread-safe instance to represent that a reading is not
        /// available, allowing returned readings to conform to a known state, which then can be checked without
        /// error-prone and complicated use of exceptions.
        /// </remarks>
        /// <seealso cref="System.Double.NaN"/>
        /// <seealso cref="SensorStatus.NotAvailable"/>
        public static readonly SensorReading Null = new SensorReading("Null", double.NaN, 1);

        /// <summary>
        /// Initializes a new instance of the <see cref="SensorReading"/> class.
        /// </summary>
        /// <remarks>
        /// Usage Notes: Since <see cref="Double.NaN"/> is a double precison floating point number, it is not the same as the <see cref="Null"/> static instance of <see cref="SensorReading"/>.
        /// </remarks>
        /// <seealso cref="Double.NaN"/>
        /// <seealso cref="Null"/>
        public SensorReading() : this(double.NaN)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SensorReading"/> class.
        /// </summary>
        /// <param name="value">The value of the sensor reading.</param>
        public SensorReading(double value) : base(value, 0)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SensorReading"/> class.
        /// </summary>
        /// <param name="value">Sensor value.</param>
        /// <param name="status">The status of the Sensor for the reading.</param>
        public SensorReading(double value, SensorStatus status)
            : base(value, (int)status)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SensorReading"/> class.
        /// </summary>
        /// <param name="value">Sensor value.</param>
        /// <param name="status">The status of the reading.</param>
        public SensorReading(double value, int status) : base(value, status)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SensorReading"/> class.
        /// </summary>
        /// <param name="sensorName">The sensor the reading was taken from.</param>
        /// <param name="value">Sensor value.</param>
        /// <param name="status">The status of the reading.</param>
        public SensorReading(string sensorName, double value, int status)
            : base(sensorName, value, status)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SensorReading"/> class.
        /// </summary>
        /// <param name="sensorName">The sensor the reading was taken from.</param>
        /// <param name="value">The value of the sensor reading.</param>
        /// <param name="status">The status of the reading.</param>
        /// <param name="unit">The unit of the reading.</param>
        public SensorReading(string sensorName, double value, int status, string unit) : base(sensorName, value, status, unit)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="SensorReading"/> class.
        /// </summary>
        /// <param name="sensorName">The sensor the reading was taken from.</param>
        /// <param name="value">Sensor value.</param>
        /// <param name="status">The status of the reading.</param>
        /// <param name="unit">The unit of the reading.</param>
        public SensorReading(string sensorName, double value, SensorStatus status, string unit)
            : base(sensorName, value, (int)status, unit)
        {
        }

        /// <summary>
        /// Gets the sensor's status representing the sensor's reading quality.
        /// </summary>
        public SensorStatus SensorStatus
        {
            // Throws ArgumentException when Status is not a defined SensorStatus member, for
            // example a raw device code.
            get
            {
                return ToSensorStatus(Status);
            }
        }

        /// <summary>
        /// Sensor reading statuses encode sensor status as well as the success of a taking a specific measurement, or
        /// signals a limitation with the sensor in general.
        /// </summary>
        /// <param name="status">The sensor's status.</param>
        /// <returns>
        /// An instance of <see cref="SensorStatus"/> that represents the sensor's status.
        /// </returns>
        /// <exception cref="ArgumentException"><paramref name="status"/> is not a valid sensor status code.</exception>
        public static SensorStatus ToSensorStatus(int status)
        {
            // Enum.IsDefined matches only exact defined values, so a combination of flags is
            // rejected even if each bit is defined.
            if (!Enum.IsDefined(typeof(SensorStatus), status))
            {
                throw new ArgumentException(Resources.ArgumentOutOfRange_InvalidEnum, "status");
            }

            return (SensorStatus)status;
        }

        /// <summary>
        /// Clone <see langword="this" /> instance of <see cref="SensorReading"/> and return the new, deep copied, instance.
        /// </summary>
        /// <returns>
        /// The cloned instance <see cref="SensorReading"/>.
        /// </returns>
        public virtual IReading Clone()
        {
            // Builds a SensorReading, so subclasses that do not override this method are cloned as
            // plain SensorReading.
            return new SensorReading(SensorName, ValueOf, Status, Unit);
        }
    }
}
