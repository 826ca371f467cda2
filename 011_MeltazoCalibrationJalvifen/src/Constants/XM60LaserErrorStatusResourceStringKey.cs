namespace Meltazo.Calibration.Jalvifen.Constants
{
    /// <summary>
    /// The resource string keys for XM60 Error Status
    /// </summary>
    public static class XM60LaserErrorStatusResourceStringKey
    {
        /// <summary>
        /// The launch laser error test failed resource string key.
        /// </summary>
        public const string LaunchLaserError = "XM60Status_LaunchLaserErrorTestFailed";

        /// <summary>
        /// The launch LaunchDiodeTripped test failed resource string key.
        /// </summary>
        public const string LaunchDiodeTripped = "XM60Status_LaunchDiodeTrippedTestFailed";

        /// <summary>
        /// The launch preheat test failed resource string key.
        /// </summary>
        public const string LaunchPreheat = "XM60Status_LaunchPreheatTestFailed";

        /// <summary>
        /// The launch unstable test failed resource string key.
        /// </summary>
        public const string LaunchUnstable = "XM60Status_LaunchUnstableTestFailed";

        /// <summary>
        /// The launch beam break test failed resource string key.
        /// </summary>
        public const string LaunchBeamBreak = "XM60Status_LaunchBeamBreakTestFailed";

        /// <summary>
        /// The launch overspeed test failed resource string key.
        /// </summary>
        public const string LaunchOverspeed = "XM60Status_LaunchOverspeedTestFailed";

        /// <summary>
        /// The launch buffer overflow test resource string key.
        /// </summary>
        public const string LaunchBufferOverflow = "XM60Status_LaunchBufferOverflowTestFailed";

        /// <summary>
        /// The launch bad checksum test resource string key.
        /// </summary>
        public const string LaunchBadChecksum = "XM60Status_LaunchBadChecksumTestFailed";

        /// <summary>
        /// The receiver not available test failed resource string key.
        /// </summary>
        public const string ReceiverNotAvailable = "XM60Status_ReceiverNotAvailableTestFailed";

        /// <summary>
        /// The receiver lock failed test failed resource string key.
        /// </summary>
        public const string ReceiverLockFailed = "XM60Status_ReceiverLockFailedTestFailed";

        /// <summary>
        /// The receiver beam break test failed resource string key.
        /// </summary>
        public const string ReceiverBeamBreak = "XM60Status_ReceiverBeamBreakTestFailed";

        /// <summary>
        /// The receiver ambient high test failed resource string key.
        /// </summary>
        public const string ReceiverAmbientHigh = "XM60Status_ReceiverAmbientHighTestFailed";

        /// <summary>
        /// The receiver saturation test failed resource string key.
        /// </summary>
        public const string ReceiverSaturation = "XM60Status_ReceiverSaturationTestFailed";

        /// <summary>
        /// The receiver roll saturation test failed resource string key.
        /// </summary>
        public const string ReceiverRollSaturation = "XM60Status_ReceiverRollSaturationTestFailed";

        /// <summary>
        /// The receiver low beam test failed resource string key.
        /// </summary>
        public const string ReceiverBeamLow = "XM60Status_ReceiverBeamLowTestFailed";

        /// <summary>
        /// The receiver buffer overflow test failed resource string key.
        /// </summary>
        public const string ReceiverBufferOverflow = "XM60Status_ReceiverBufferOverflowTestFailed";

        /// <summary>
        /// The receiver low battery test failed resource string key.
        /// </summary>
        public const string ReceiverBatteryLow = "XM60Status_ReceiverBatteryLowTestFailed";
    }
}
