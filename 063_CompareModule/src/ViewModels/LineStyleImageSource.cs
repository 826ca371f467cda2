namespace CompareModule.ViewModels
{
    using OxyPlot;
    /// <summary>
    /// Mutable struct: assignments to elements copied out of a list change only the copy.
    /// </summary>
    public struct LineStyleImageSource
    {
        /// <summary>
        /// The line style
        /// </summary>
        public LineStyle SeriesLineStyleType;
        public string ImagePath { get; set; }
    }
}
