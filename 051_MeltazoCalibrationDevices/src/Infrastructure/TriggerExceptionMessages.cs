namespace Meltazo.Calibration.Devices.Infrastructure
{
    /// <summary>
    /// Resource keys for trigger failures, looked up to get the text shown.
    /// </summary>
    public static class TriggerExceptionMessages
    {
        /// <summary>
        /// key for to look up in Utility.GetString
        /// </summary>
        public const string LaserDetached = "TestFailures_LaserDetached";
    }
}
