namespace Meltazo.Calibration.Devices.XL
{
    /// <summary>
    /// Interface for triggering the XL.
    /// </summary>
    public interface ITrigger
    {
        /// <summary>
        /// Get the value to capture when triggered.
        /// </summary>
        double TriggeredValue { get; }

        /// <summary>
        /// Determine whether the specified frame meets the trigger requirements.
        /// </summary>
        bool IsTriggerDetected(LaserFrame frame);
   
        /// <summary>
        /// Determine whether the specified frame has failed to acheive triggering.
        /// </summary>
        bool IsTargetMissed(LaserFrame frame);
    }
}
