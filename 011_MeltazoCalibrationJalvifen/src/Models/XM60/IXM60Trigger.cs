namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    /// <summary>
    /// Interface for triggers applicable for XM60.
    /// </summary>
    public interface IXM60Trigger
    {
        /// <summary>
        /// Value at which the trigger was triggered.
        /// </summary>
        XM60Reading TriggeredValue { get; }

        /// <summary>
        /// Returns true if given reading passes the trigger condition, false otherwise.
        /// </summary>
        /// <param name="value">XM60 device readings.</param>
        /// <returns>True if given reading passes the trigger condition, false otherwise.</returns>
        bool IsTriggerDetected(XM60Reading value);

        /// <summary>
        /// Returns true if given reading suggests that we have missed the target, false otherwise.
        /// </summary>
        /// <param name="value">XM60 device readings.</param>
        /// <returns>True if given reading suggests that we have missed the target, false otherwise.</returns>
        bool IsTargetMissed(XM60Reading value);
    }
}
