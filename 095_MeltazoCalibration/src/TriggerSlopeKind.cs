namespace Meltazo.Calibration
{
    namespace Acquisition
    {
        /// <summary>
        /// Indicates the slope of an external synchronizing trigger (the change in 
        /// trigger level) to signal that data acquisition should start.
        /// </summary>
        public enum TriggerSlopeKind
        {
            /// <summary>
            /// Data acquisition is started if the trigger is rising.
            /// </summary>
            Rising,
            /// <summary>
            /// Data acquisition is started if the trigger is falling.
            /// </summary>
            Falling,
            /// <summary>
            /// Data acquisition is started if the trigger is rising or falling.
            /// </summary>
            Either
        }
    }
}
