namespace Meltazo.Calibration.Valrevia.Infrastructure.Constants
{
    /// <summary>
    /// List of all the prism region names used in shell.
    /// </summary>
    public class RegionNames
    {
        /// <summary>
        /// The main region.
        /// </summary>
        public const string MainRegion = "MainRegion";

        /// <summary>
        /// The analysis toolbar tools.
        /// </summary>
        public const string AnalysisToolbarRegion = "AnalysisToolbarRegion";

        /// <summary>
        /// The test explorer view region.
        /// </summary>
        public const string TestExplorerRegion = "TestExplorerRegion";

        /// <summary>
        /// The test explorer region's toolbar region.
        /// </summary>
        public const string TestExplorerToolbarRegion = "TestExplorerToolbarRegion";

        /// <summary>
        /// The main region's data region.
        /// </summary>
        public const string TestExplorerDataRegion = "TestExplorerDataRegion";

        /// <summary>
        /// Name constants for shell regions; views are found by these exact strings, so a rename
        /// must change every user.
        /// </summary>
        public const string ReviewToolbarRegion = "ReviewToolbarRegion";

        public const string BattersbyContentRegion = "BattersbyContentRegion";

        public const string BattersbyConfigRegion = "BattersbyConfigRegion";

        public const string DynamicHeaderRegion = "DynamicHeaderRegion";

    }
}
