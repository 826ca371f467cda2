namespace Meltazo.Calibration.Jalvifen.Constants
{
    /// <summary>
    /// Names of core tag types. Tags store non-formalised data, and are
    /// not typically searchable. In contrast to headings and reports.
    /// </summary>
    public static class TagNames
    {
        /// <summary>
        /// Identifies a test is incomplete, so can not be
        /// loaded into the normal test browse.
        /// </summary>
        public const string Incomplete = "Incomplete";

        /// <summary>
        /// Identifies a test method in a document.
        /// </summary>
        public const string TestMethod = "TestMethod";
    }
}
