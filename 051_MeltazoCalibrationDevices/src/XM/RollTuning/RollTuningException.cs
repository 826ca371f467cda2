using System;
using System.Runtime.Serialization;

namespace Meltazo.Calibration.Devices.XM.RollTuning
{
    /// <summary>
    /// <see cref="Exception"/> to be thrown when an error occurs during roll tuning.
    /// </summary>
    [Serializable]
    public class RollTuningException : Exception
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RollTuningException"/> class.
        /// </summary>
        public RollTuningException()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RollTuningException"/> class.
        /// </summary>
        /// <param name="message">The exception message.</param>
        public RollTuningException(string message)
            : base(message)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RollTuningException"/> class.
        /// </summary>
        /// <param name="message">The exception message.</param>
        /// <param name="innerException">The inner <see cref="Exception"/>.</param>
        public RollTuningException(string message, Exception innerException)
            : base(message, innerException)
        {
        }

        /// <summary>
        /// Needed so the exception can be deserialized; derived types must keep this constructor.
        /// </summary>
        protected RollTuningException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }
    }

    /// <summary>
    /// <see cref="RollTuningException"/> to be thrown when the control granularity is too low.
    /// </summary>
    [Serializable]
    public class ControlGranularityTooLowException : RollTuningException
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ControlGranularityTooLowException"/> class.
        /// </summary>
        public ControlGranularityTooLowException()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ControlGranularityTooLowException"/> class.
        /// </summary>
        /// <param name="message">The exception message.</param>
        public ControlGranularityTooLowException(string message)
            : base(message)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ControlGranularityTooLowException"/> class.
        /// </summary>
        /// <param name="message">The exception message.</param>
        /// <param name="innerException">The inner <see cref="Exception"/>.</param>
        public ControlGranularityTooLowException(string message, Exception innerException)
            : base(message, innerException)
        {
        }

        /// <summary>
        /// Deserialization constructor, kept for the same reason as on the base exception.
        /// </summary>
        protected ControlGranularityTooLowException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }
    }

    /// <summary>
    /// <see cref="RollTuningException"/> to be thrown when the root of a function is not within the bracketing interval.
    /// </summary>
    [Serializable]
    public class RootNotWithinBracketingIntervalException : RollTuningException
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RootNotWithinBracketingIntervalException"/> class.
        /// </summary>
        public RootNotWithinBracketingIntervalException()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RootNotWithinBracketingIntervalException"/> class.
        /// </summary>
        /// <param name="message">The exception message.</param>
        public RootNotWithinBracketingIntervalException(string message)
            : base(message)
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="RootNotWithinBracketingIntervalException"/> class.
        /// </summary>
        /// <param name="message">The exception message.</param>
        /// <param name="innerException">The inner <see cref="Exception"/>.</param>
        public RootNotWithinBracketingIntervalException(string message, Exception innerException)
            : base(message, innerException)
        {
        }

        /// <summary>
        /// Deserialization constructor, kept for the same reason as on the base exception.
        /// </summary>
        protected RootNotWithinBracketingIntervalException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }
    }
}
