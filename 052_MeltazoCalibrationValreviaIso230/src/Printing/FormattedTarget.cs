namespace Meltazo.Calibration.Valrevia.Iso230.Part2.Printing
{
    /// <summary>
    /// FormattedTarget object
    /// </summary>
    public class FormattedTarget
    {
        /// <summary>
        /// Gets or sets the number.
        /// </summary>
        /// <value>
        /// The number.
        /// </value>
        public int Number { get; set; }

        /// <summary>
        /// Gets or sets the position.
        /// </summary>
        /// <value>
        /// The position.
        /// </value>
        public string Position { get; set; }
    }
}
