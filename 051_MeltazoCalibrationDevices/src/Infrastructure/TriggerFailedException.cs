/*
 * Defines two exception types, one for failed and one for missed triggers. Neither adds any
 * members: each constructor just passes the message, inner exception or serialized data on to
 * Exception.
 */
using System;

using System.Runtime.Serialization;

namespace Meltazo.Calibration.Devices.Infrastructure
{
    [Serializable]
    public class TriggerFailedException : Exception
    {
        public TriggerFailedException() { }
        public TriggerFailedException( string message ) : base( message ) { }
        public TriggerFailedException( string message, Exception inner ) : base( message, inner ) { }
        /// <summary>
        /// Needed alongside [Serializable] so the exception can be rebuilt from serialized data.
        /// </summary>
        protected TriggerFailedException(
        SerializationInfo info,
        StreamingContext context )
        : base( info, context ) { }
    }

    [Serializable]
    public class TriggerMissedException : Exception
    {
        public TriggerMissedException() { }
        public TriggerMissedException( string message ) : base( message ) { }
        public TriggerMissedException( string message, Exception inner ) : base( message, inner ) { }
        protected TriggerMissedException(
        SerializationInfo info,
        StreamingContext context )
        : base( info, context ) { }
    }

}
