namespace Meltazo.Calibration.Valrevia.Model.Constants
{
    /// <summary>
    /// The trigger mode.
    /// </summary>
    public static class TriggerModeKind
    {
        /// <summary>
        /// Automatic position based trigger mode
        /// </summary>
        public const string AutomaticPositionBased = "PositionBased";

        /// <summary>
        /// Automatic time based trigger mode
        /// </summary>
        public const string AutomaticTimeBased = "TimeBased";

        /// <summary>
        /// TPin trigger mode
        /// </summary>
        public const string TPin = "TPin";

        /// <summary>
        /// Manual trigger mode
        /// </summary>
        public const string Manual = "Manual";
    }
}
