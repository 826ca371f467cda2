namespace Meltazo.Calibration.Acquisition
{
    /// <summary>
    /// Creates <see cref="Trigger"/> objects.
    /// </summary>    
    public abstract class TriggerFactory
    {
        /// <summary>
        /// Convenience method that creates a new instance of <see cref="Trigger"/>.
        /// </summary>
        public abstract Trigger CreateTrigger();
        /// <summary>
        /// Each method returns a Trigger of a different kind; callers choose by method, not by
        /// argument.
        /// </summary>
        public abstract Trigger CreateSignalStrengthTrigger();
        public abstract Trigger CreateTPinTrigger();
        public abstract Trigger CreateTPinInterpolatedTrigger();
    }
}
