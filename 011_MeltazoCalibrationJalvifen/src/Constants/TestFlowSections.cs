namespace Meltazo.Calibration.Jalvifen.Constants
{
    /// <summary>
    /// Static test flow sections. (e.g. pre-data capture, data capture and post-data capture).
    /// </summary>
    public static class TestFlowSections
    {
        /// <summary>
        /// Alignment section.
        /// </summary>
        public const string AlignmentSection = "Alignment";

        /// <summary>
        /// Data capture section.
        /// </summary>
        public const string DataCaptureSection = "DataCapture";
    }
}
