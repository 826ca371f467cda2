namespace Meltazo.Calibration.Tamhini.Parser
{
    /// <summary>
    /// Tokenized Statement.
    /// </summary>
    public class TokenizedStatement
    {
        /// <summary>
        /// Gets or sets the instruction.
        /// </summary>
        /// <value>The instruction.</value>
        public string Instruction { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is valid.
        /// </summary>
        /// <value><c>true</c> if this instance is valid; otherwise, <c>false</c>.</value>
        public bool IsValid { get; set; }

        /// <summary>
        /// Gets or sets the label.
        /// </summary>
        /// <value>The label.</value>
        public string Label { get; set; }

        /// <summary>
        /// Determines whether this instance contains a label.
        /// </summary>
        /// <returns><c>true</c> if this instance contains a label; otherwise, <c>false</c>.</returns>
        public bool ContainsLabel()
        {
            // Whitespace-only labels count as no label.
            return !string.IsNullOrWhiteSpace(this.Label);
        }
    }
}
