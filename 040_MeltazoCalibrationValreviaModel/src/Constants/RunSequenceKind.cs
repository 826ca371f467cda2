namespace Meltazo.Calibration.Valrevia.Model.Constants
{
    /// <summary>
    /// The run sequence.
    /// </summary>
    public enum RunSequenceKind
    {
        /// <summary>
        /// Alternate run sequence.
        /// </summary>
        Alternate,

        /// <summary>
        /// Sequential run sequence.
        /// </summary>
        Sequential,
    }
}
