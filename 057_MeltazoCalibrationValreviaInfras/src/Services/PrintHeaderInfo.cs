namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Services
{
    /// <summary>
    /// Report Header.
    /// </summary>
    public class PrintHeaderInfo
    {
        /// <summary>
        /// Gets or sets the header text.
        /// </summary>
        /// <value>
        /// The header text.
        /// </value>
        public string HeaderText { get; set; }

        /// <summary>
        /// Gets or sets the header logo.
        /// </summary>
        /// <value>
        /// The header logo.
        /// </value>
        public string HeaderLogo { get; set; }

        /// <summary>
        /// Gets or sets the information.
        /// </summary>
        /// <value>
        /// The information.
        /// </value>
        public string Information { get; set; }

        /// <summary>
        /// Gets or sets the author.
        /// </summary>
        /// <value>
        /// The author.
        /// </value>
        public string Author { get; set; }
    }
}
