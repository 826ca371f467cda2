namespace Meltazo.Calibration.Jalvifen.Constants
{
    /// <summary>
    /// User chosen  trigger modes.
    /// </summary>
    public static class TriggerModeKind
    {
        /// <summary>
        /// Automatic Trigger Mode Position Based.
        /// </summary>
        public const string AutomaticPositionBased = "PositionBased";

        /// <summary>
        /// Automatic Trigger Mode Time Based.
        /// </summary>
        public const string AutomaticTimeBased = "TimeBased";

        /// <summary>
        /// Trigger Mode T-PIN.
        /// </summary>
        public const string TPin = "TPin";

        /// <summary>
        /// Manual Trigger Mode.
        /// </summary>
        public const string Manual = "Manual";
    }
}
