/*
 * Exception thrown by DiodeModeMonitor.Process when no switch is pending and a packet lacks the
 * flags of the current target diode mode.
 */
using System;

namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    [Serializable]
    public class InvalidReceiverDiodeSamplingException : Exception
    {
        public InvalidReceiverDiodeSamplingException()
        {
        }

        public InvalidReceiverDiodeSamplingException(string message)
            : base(message)
        {
        }

        public InvalidReceiverDiodeSamplingException(string message, Exception inner)
            : base(message, inner)
        {
        }
        
        /// <summary>
        /// Serialization constructor used to rebuild the Serializable exception from stored data.
        /// </summary>
        protected InvalidReceiverDiodeSamplingException(System.Runtime.Serialization.SerializationInfo info,
                                                      System.Runtime.Serialization.StreamingContext context)
            : base(info, context)
        {
        }
    }
}
