namespace Meltazo.Calibration.Valrevia.LorveVik.Models
{
    /// <summary>
    ///   Describes the approach direction towards a recorded feedback target.
    /// </summary>
    public enum ApproachDirectionKind
    {
        Forward = 0,
        Reverse = 1,
    }
}
