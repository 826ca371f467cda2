namespace Meltazo.Calibration
{
    namespace Acquisition
    {
        /// <summary>
        /// Indicates the level of an external synchronizing trigger that should result
        /// in data acquisition.
        /// </summary>
        public enum TriggerLevelKind
        {
            /// <summary>
            /// Data acquisition is started if the trigger is above a defined level.
            /// </summary>
            HigherThan,
            /// <summary>
            /// Data acquisition is started if the trigger is below a defined level.
            /// </summary>
            LowerThan,
        }
    }
}
