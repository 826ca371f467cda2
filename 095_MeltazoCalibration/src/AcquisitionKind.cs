namespace Meltazo.Calibration
{
    namespace Acquisition
    {
        /// <summary>
        /// Specifies the method of controlling the data acquisition process.
        /// </summary>
        public enum AcquisitionKind
        {
            /// <summary>
            /// Enables triggered data acquisition.
            /// </summary>
            TriggerBased,
            /// <summary>
            /// Enables timed data acquisition.
            /// </summary>
            TimeBased
        }
    }
}
