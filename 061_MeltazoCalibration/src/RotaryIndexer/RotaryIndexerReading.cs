using System;
using Meltazo.Calibration.Sensors;
using Meltazo.Calibration.Utility;

namespace Meltazo.Calibration.RotaryIndexer
{
    /// <summary>
    /// A thread safe value of a Rotary Indexer output.
    /// </summary>
    [Serializable]
    public class RotaryIndexerReading<T> : SensorReading<T>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RotaryIndexerReading{T}"/> class that represents a reading
        /// that is not available.
        /// </summary>
        /// <param name="sensorName">The sensor the reading was taken from.</param>
        /// <param name="unit">The unit of the reading.</param>
        protected RotaryIndexerReading(string sensorName, string unit)
            : this(
            sensorName,
            default(T),
            RotaryIndexerStatus.NotAvailable | RotaryIndexerStatus.SensorError,
            unit)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RotaryIndexerReading{T}"/> class.
        /// </summary>
        /// <param name="sensorName">The sensor the reading was taken from.</param>
        /// <param name="value">The value of the reading.</param>
        /// <param name="status">Signals if the reading was taken properly and is in a usuable state.</param>
        /// <param name="unit">The unit of the reading.</param>
        public RotaryIndexerReading(string sensorName, T value, int status, string unit) :
            this(sensorName, value, (RotaryIndexerStatus)status, unit)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RotaryIndexerReading{T}"/> class.
        /// </summary>
        /// <param name="sensorName">The sensor the reading was taken from.</param>
        /// <param name="value">The value of the reading.</param>
        /// <param name="status">Signals if the reading was taken properly and is in a usuable state.</param>
        /// <param name="unit">The unit of the reading.</param>
        public RotaryIndexerReading(string sensorName, T value, RotaryIndexerStatus status, string unit) :
            base(sensorName, value, (int)status, unit)
        {
        }

        /// <summary>
        /// Gets the status of the reading.
        /// </summary>
        public RotaryIndexerStatus RotaryIndexerStatus
        {
            // A plain cast; any integer is accepted, including combinations of flags.
            get
            {
                return (RotaryIndexerStatus)Status;
            }
        }

        /// <summary>
        /// Returns a value indicating whether the reading is valid.
        /// </summary>
        /// <remarks>
        /// To be considered valid, the reading's <see cref="RotaryIndexerStatus"/> has neither
        /// <see cref="Meltazo.Calibration.RotaryIndexer.RotaryIndexerStatus.SensorError"/> nor
        /// <see cref="Meltazo.Calibration.RotaryIndexer.RotaryIndexerStatus.NotAvailable"/> set.
        /// </remarks>
        /// <returns><see langword="true"/> if the reading is valid; otherwise <see langword="false"/>.</returns>
        /// <seealso cref="Meltazo.Calibration.Utility.Reading{T}.IsValid"/>
        protected override bool IsValid()
        {
            // Overrides the base rule that treats only status 0 as valid: other flags still count
            // as valid here as long as neither error bit is set.
            return RotaryIndexerReading.IsReadingValid(RotaryIndexerStatus);
        }
    }

    /// <summary>
    /// A thread safe readable value of a Rotary Indexer output.
    /// </summary>
    /// <threadsafety instance="true"/>
    [Serializable]
    public class RotaryIndexerReading : RotaryIndexerReading<double>, IReading, IReading<double>
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RotaryIndexerReading"/> class.
        /// </summary>
        /// <param name="sensorName">The sensor the reading was taken from.</param>
        /// <param name="unit">The unit of the reading.</param>
        protected RotaryIndexerReading(string sensorName, string unit)
            : base(
            sensorName,
            double.NaN,
            RotaryIndexerStatus.NotAvailable | RotaryIndexerStatus.SensorError,
            unit)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RotaryIndexerReading"/> class.
        /// </summary>
        /// <param name="sensorName">The sensor the reading was taken from.</param>
        /// <param name="value">The value of the reading.</param>
        /// <param name="status">Signals if the reading was taken properly and is in a usuable state.</param>
        /// <param name="unit">The unit of the reading.</param>
        public RotaryIndexerReading(string sensorName, double value, int status, string unit)
            : base(sensorName, value, status, unit)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RotaryIndexerReading"/> class.
        /// </summary>
        /// <param name="sensorName">The sensor the reading was taken from.</param>
        /// <param name="value">The value of the reading.</param>
        /// <param name="status">Signals if the reading was taken properly and is in a usuable state.</param>
        /// <param name="unit">The unit of the reading.</param>
        public RotaryIndexerReading(string sensorName, double value, RotaryIndexerStatus status, string unit)
            : base(sensorName, value, (int)status, unit)
        {
        }

        /// <summary>
        /// Returns an <see cref="RotaryIndexerReading"/> for the the sensor <paramref name="sensorName" />.
        /// </summary>
        /// <param name="sensorName">The sensor the reading was taken from.</param>
        /// <param name="unit">The unit of the reading.</param>
        /// <returns>
        /// A <see cref="RotaryIndexerReading"/> that represents a reading that is not available.
        /// </returns>
        public static RotaryIndexerReading Empty(string sensorName, string unit)
        {
            // Creates a new instance on each call, with value NaN and status NotAvailable |
            // SensorError, so IsValid returns false.
            return new RotaryIndexerReading(sensorName, unit);
        }

        /// <summary>
        /// Determines whether the given <paramref name="status"/> indicates that the reading is valid.
        /// </summary>
        /// <param name="status">
        /// A <see cref="RotaryIndexerStatus"/>.
        /// </param>
        /// <returns>
        /// <see langword="true"/> if the status indicates that the reading is valid; otherwise
        /// <see langword="false"/>.
        /// </returns>
        public static bool IsReadingValid(RotaryIndexerStatus status)
        {
            // Valid only when neither SensorError nor NotAvailable is set; any other combination
            // of flags is still valid.
            return (status & (RotaryIndexerStatus.SensorError | RotaryIndexerStatus.NotAvailable)) == 0;
        }

        /// <summary>
        /// Clone <see langword="this" /> instance of <see cref="RotaryIndexerReading"/> and return the new, deep copied, instance.
        /// </summary>
        /// <returns>
        /// The cloned instance <see cref="RotaryIndexerReading"/>.
        /// </returns>
        public virtual IReading Clone()
        {
            // Keeps the name, value, status and unit, so validity comes out the same in the clone.
            return new RotaryIndexerReading(SensorName, ValueOf, Status, Unit);
        }
    }
}
