namespace Meltazo.Calibration.Devices.XC
{
    /// <summary>
    /// Notification ids sent by the device; ids must stay between 64 and 127.
    /// </summary>
    public static class VendorSpecificNotification
    {
        /// <summary>
        /// Thie ID indicates that the device is sending an update notification.
        /// Only use IDs from 64 - 127!
        /// </summary>
        public const byte SensorUpdate = 65;
    }
}
