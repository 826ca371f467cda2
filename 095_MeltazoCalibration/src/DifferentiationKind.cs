namespace Meltazo.Calibration
{
    namespace Instrumentation
    {
        /// <summary>
        /// An enumerator that describes how position acquisition data should be converted.
        /// </summary>
        public enum DifferentiationKind
        {
            /// <summary>
            /// Position data is to be acquired with no conversion.
            /// </summary>
            Displacement = 0,
            /// <summary>
            /// Position data modified as specified by linear velocity.
            /// </summary>
            Velocity = 1,
            /// <summary>
            /// Position data modified as specified by linear acceleration.
            /// </summary>
            Acceleration = 2,
        }
    }
}
