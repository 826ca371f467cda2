namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Print
{
    /// <summary>
    /// A container for the Print Document Header data.
    /// </summary>
    public class PrintDocumentHeader
    {
        /// <summary>
        /// Gets or sets the title to be displayed on the print document HEADER.
        /// </summary>
        public string Title { get; set; }

        /// <summary>
        /// Gets or sets the author, such as Operator name.
        /// </summary>
        public string Author { get; set; }

        /// <summary>
        /// Gets or sets additional information useful to include in the header of the print document
        /// Will be left aligned
        /// </summary>
        public string Information { get; set; }

        /// <summary>
        /// Gets or sets the path to the image to use as the logo.
        /// </summary>
        public string LogoImagePath { get; set; }

        /// <summary>
        /// Gets or sets a string of the channel name for use as the channel count in page numbers
        /// </summary>
        public string ChannelName { get; set; }
    }
}
