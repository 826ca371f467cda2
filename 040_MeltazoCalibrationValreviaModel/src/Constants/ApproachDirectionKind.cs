namespace Meltazo.Calibration.Valrevia.Model.Constants
{

    /// <summary>
    /// The approach direction.
    /// </summary>
    public enum ApproachDirectionKind
    {
        /// <summary>
        /// Forward.
        /// </summary>
        Forward,

        /// <summary>
        /// Reverse.
        /// </summary>
        Reverse,

        /// <summary>
        /// Rotary approach direction clockwise.
        /// </summary>
        CW,

        /// <summary>
        /// Rotary approach direction counter clockwise.
        /// </summary>
        CCW
    }
}
