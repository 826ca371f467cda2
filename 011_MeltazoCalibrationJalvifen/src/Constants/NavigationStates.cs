namespace Meltazo.Calibration.Jalvifen.Constants
{
    /// <summary>
    /// Static navigation states.
    /// </summary>
    public static class NavigationStates
    {
        /// <summary>
        /// Gets the define state name.
        /// </summary>
        public const string DefineState = "DEFINE";

        /// <summary>
        /// Gets the align state name.
        /// </summary>
        public const string AlignState = "ALIGN";

        /// <summary>
        /// Gets the capture state name.
        /// </summary>
        public const string CaptureState = "CAPTURE";
    }
}
