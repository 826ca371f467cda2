namespace Meltazo.Calibration.Valrevia.Model.Constants
{
    /// <summary>
    /// The target sequence.
    /// </summary>
    public enum TargetSequenceKind
    {
        /// <summary>
        /// Linear returns to the same side each run.
        /// </summary>
        Linear = 0,

        /// <summary>
        /// The pendulum sequence moves from first to last position then back down to the first.
        /// </summary>
        Pendulum = 2,
        
        /// <summary>
        /// Sequential returns to the same side but does the sequence again on each run. For example 0,25,50,0,25,50. 
        /// </summary>
        Pilgrim = 1,
        
        /// <summary>
        /// ISO10360 targeting.
        /// </summary>
        ISO10360 = 3,
    }
}
