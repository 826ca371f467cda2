namespace Meltazo.Calibration.Valrevia.Iso230.Part2.Printing
{
    /// <summary>
    /// Bi directional value pair object
    /// </summary>
    public class BidirectionalValuePair
    {
        /// <summary>
        /// Gets or sets the positive values.
        /// </summary>
        /// <value>
        /// The pos value.
        /// </value>
        public string PosValue { get; set; }

        /// <summary>
        /// Gets or sets the negative values.
        /// </summary>
        /// <value>
        /// The neg value.
        /// </value>
        public string NegValue { get; set; }
    }
}
