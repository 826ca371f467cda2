namespace Meltazo.Calibration.Jalvifen.Models
{
    /// <summary>
    /// Computation to be applied to the disctance between the trigger and the target to get the overrun during overrun detection.
    /// </summary>
    public enum ApproachDirectionKind
    {
        /// <summary>
        /// Trigger target distance get added to the overrun.
        /// </summary>
        Forward = 0,

        /// <summary>
        /// Trigger target distance get subtracted from the overrun.
        /// </summary>
        Reverse = 1
    }
}
