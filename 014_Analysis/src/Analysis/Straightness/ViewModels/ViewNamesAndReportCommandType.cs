namespace Analysis.Straightness.ViewModels
{
    /// <summary>
    /// File Containign Names To Views for Squarness And Parallelism Views
    /// </summary>
    public static class ViewNames
    {
        /// <summary>
        /// View SquarenessView
        /// </summary>
        public const string SquarenessView = "SquarenessView";
        /// <summary>
        /// View ParallelismView
        /// </summary>
        public const string ParallelismView = "ParallelismView";
        /// <summary>
        /// View RotationalParallelismView
        /// </summary>
        public const string RotationalParallelismView = "RotationalParallelismView";
        /// <summary>
        /// View SquarenessHeader
        /// </summary>
        public const string SquarenessHeaderView = "SquarenessHeader";
    }

    /// <summary>
    /// Options For Printing Command
    /// </summary>
    public enum PrintCommandType
    {
        /// <summary>
        /// Printing Command Sets View PDF
        /// </summary>
        ViewPdf,
        /// <summary>
        /// Printing Command Sets Print
        /// </summary>
        Print
    }
}
