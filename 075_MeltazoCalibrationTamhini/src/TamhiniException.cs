using System;
using System.Runtime.Serialization;

namespace Meltazo.Calibration.Tamhini
{
    /// <summary>
    /// Custom exception for Tamhini. This is the base exception.
    /// </summary>
    [Serializable]
    public class TamhiniException : InvalidOperationException
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="TamhiniException" /> class.
        /// </summary>
        public TamhiniException() : base() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="TamhiniException" /> class.
        /// </summary>
        /// <param name="message">The message.</param>
        public TamhiniException(string message) : base(message) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="TamhiniException" /> class.
        /// </summary>
        /// <param name="message">The message.</param>
        /// <param name="innerException">The inner exception.</param>
        public TamhiniException(string message, Exception innerException) : base(message, innerException) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="TamhiniException"/> class.
        /// </summary>
        /// <param name="serializationInfo">The serialization information.</param>
        /// <param name="streamingContext">The streaming context.</param>
        protected TamhiniException(SerializationInfo serializationInfo, StreamingContext streamingContext) : base(serializationInfo, streamingContext) { }
    }
}
