/*
 * Command codes for XM60. The getters are small integers, and the setters have bit 31 set. Where
 * both exist, the low bits match: GetGain 23 pairs with SetGain 0x80000017 (0x17 is 23), and
 * GetServoLevels 18 pairs with SetServoLevel 0x80000012.
 */
namespace Meltazo.Calibration.Devices.XM
{
    public static class XM60CommandCodes
    {
        public const uint GetUsageCommand = 3;
        public const uint GetVersion = 4;
        public const uint GetLastError = 5;
        public const uint GetWavelengths = 6;
        public const uint GetConfigureFilter = 9;
        public const uint GetServoLevels = 18;
        public const uint GetReceiverVersion = 25;
        public const uint GetGain = 23;
        public const uint GetReceiverFeatures = 26;

        public const uint SetConfigureFilter = 0x80000009;
        public const uint SetClearErrors = 0x80000014;
        public const uint SetSynchronize = 0x80000001;
        public const uint SetServoLevel = 0x80000012;
        public const uint SetServoStep = 0x80000013;
        public const uint SetDiodeMode = 0x80000016;
        public const uint SetGain = 0x80000017;
        /// <summary>
        /// Same value as SET_CLEAR_ERRORS in XLCommandCodes. XM clears errors with 0x80000014
        /// instead, so codes do not carry over between device families.
        /// </summary>
        public const uint SetResetPosition = 0x80000011;
        public const uint SetLaunchTriggerCommand = 0x80000015;
        public const uint SetReceiverFeatures = 0x8000001A;
        public const uint SetReceiverPowerState = 0x8000001B;
    }
}
