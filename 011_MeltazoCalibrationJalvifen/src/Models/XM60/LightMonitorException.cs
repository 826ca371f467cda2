/*
 * Exception type for light monitor failures, passing the message and inner exception to the base
 * Exception constructors.
 */
using System;
using System.Runtime.Serialization;

namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    [Serializable]
    public class LightMonitorException : Exception
    {
        public LightMonitorException()
        {
        }

        public LightMonitorException(string message)
            : base(message)
        {
        }

        public LightMonitorException(string message, Exception inner)
            : base(message, inner)
        {
        }

        /// <summary>
        /// Serialization constructor that rebuilds the Serializable exception from stored data.
        /// </summary>
        protected LightMonitorException(SerializationInfo info, StreamingContext context)
            : base(info, context)
        {
        }
    }
}
