namespace Meltazo.Calibration.Jalvifen.Constants
{
    /// <summary>
    /// Headings in Test Info Page
    /// </summary>
    public static class TestInfoHeadings
    {
        /// <summary>
        /// Gets the Machine Number (ie Machine Serial Number).
        /// </summary>
        public const string MachineNumber = "MachineNumber";

        /// <summary>
        /// Gets the ProjectNumber.
        /// </summary>
        public const string ProjectNumber = "ProjectNumber";

        /// <summary>
        /// Gets the QualityAssuranceReference
        /// </summary>
        public const string QualityAssuranceReference = "QualityAssuranceReference";

        /// <summary>
        /// Gets the PretestComments.
        /// </summary>
        public const string PretestComments = "PretestComments";
    }
}
