using System.Runtime.InteropServices;

namespace Vallerix.Cmm.Driver.Interface.v400
{
    public enum ERequest
    {
        eConnectRequest = 0,
        eDisconnectRequest = 1
    }

    /// <remarks>
    ///  Represents the different sync protocols available for data transfer
    ///  synchronisation.
    /// </remarks>
    public enum EStdSyncType
    {
        /// <summary>
        /// Numeric values are fixed so they match the values the scanner side expects; do not
        /// renumber.
        /// </summary>
        eSyncTypeSwitchedClock = 0,
        eSyncTypeContinuousClock = 1,
        eSyncTypeExternalClock = 2,  // ext. clock
    };

    /// <remarks>
    ///  Represents different two-tier Sync Clock Selectors.
    /// </remarks>
    public enum ESyncClockModes
    {
        eSyncClockModeContinuous = 0,
        eSyncClockModeSwitched = 1
    };

    /// <remarks>
    ///  Represents different Sync Interface Types.
    /// </remarks>
    public enum ESyncInterfaces
    {
        /// <summary>
        /// Sign encodes polarity: a negative value is the inverted form of the same line type, e.g.
        /// -2 is inverted logic.
        /// </summary>
        eSyncLineNone = 0,
        eSyncLineDiff = (+1),
        eSyncLineDiffNeg = (-1),
        eSyncLineLogic = (+2),
        eSyncLineLogicNeg = (-2),
        eSyncLineOC = (+3),
        eSyncLineOCNeg = (-3),
        eSyncLineOpto = (+4),
        eSyncLineOptoNeg = (-4)
    };

    public enum EQualityFilterType
    {
        EQualityFilterStandard = 0,
        EQualityFilterWeak = 1,
        EQualityFilterMedium = 2,
        EQualityFilterStrong = 3
    };

    /// <summary>
    /// Values 0 to 6 are read and write; 7 and above are read only and should not be written.
    /// </summary>
    public enum EParam
    {
        // R/W parameters
        EPar_ExposureTime = 0, // Exposure Time of Optical Sensor
        EPar_LinLogMode = 1, // LinearLogMode you are using
        EParLinLogValue1 = 2, // LinearLog ThresholdValue1
        EParLinLogValue2 = 3, // LinearLog ThresholdValue2
        EParLinLogTime1 = 4, // LinearLog ThresholdTime1
        EParLinLogTime2 = 5, // LinearLog ThresholdTime2
        EPar_Threshold = 6, // Edge Threshold level used by LineScanner

        // R/O parameters
        EPar_CameraSerialNumber = 7, // Scanner Serial Number
        EPar_FPGARevisionMajor = 8, // Scanner Revision Number Major of firmware
        EPar_FPGARevisionMinor = 9, // Scanner Revision Number Minor of firmware
        EPar_FPGARevisionBuild = 10, // Scanner Revision Number Build of firmware

        EPar_CameraRevMajor = 11,
        EPar_CameraRevMinor = 12,
        EPar_CameraRevBuild = 13,
    };

    /// <remarks>
    ///  Identifiers for the scanner LEDs.
    /// </remarks>
    public enum EScannerLEDs
    {
        eRGB_R = 0, // RGB - Red Channel
        eRGB_G = 1, // RGB - Green Channel
        eRGB_B = 2, // RGB - Blue Channel

        eOnBoard = 3,// On Board LED
        eLED1 = 4, // LED 1
        eLED2 = 5, // LED 2
        eLED3 = 6, // LED 3
        eLED4 = 7, // LED 4
    };

    /// <remarks>
    /// Identifiers for the input keys.
    /// </remarks>
    public enum EInputControlKey
    {
        /// <summary>
        /// Zero based: KEY_1 is 0, so key number n maps to n - 1.
        /// </summary>
        KEY_1 = 0x00,
        KEY_2 = 0x01,
        KEY_3 = 0x02,
        KEY_4 = 0x03,
        KEY_ENCODER = 0x04,
    };

    /// <remarks>
    /// Represents the error state of the EtherCAT network.
    /// </remarks>
    public enum EEtherCATErrorState
    {
        /// <summary>
        /// Zero means no error in each EtherCAT enum; any other value is a fault.
        /// </summary>
        ECATError_OK = 0,             // No EtherCAT Error
        ECATError_Error = 1,            // Unknown Error
        ECATError_InvalidVPRS = 2,            // Invalid Network Configuration
        ECATError_InitializationError = 3,            // Startup/Initialisation Error
        ECATError_SlaveDisabled = 4,             // Slave disabled
    };

    /// <remarks>
    /// Represents the link state of the EtherCAT network.
    /// </remarks>
    public enum EEtherCATLinkState
    {
        ECATLink_OK = 0,              // No EtherCAT Link Error
        ECATLink_SlaveNotPresent = 1,             // Missing Unit
        ECATLink_SlaveLinkError = 2,             // Unknown Link Failure
        ECATLink_SlaveMissingLink = 3,             // No Link on a Link In
        ECATLink_SlaveUnexpectedLink = 4,             // Link on wrong socket
    };

    /// <remarks>
    /// Represents the current EtherCAT layer state.
    /// </remarks>
    public enum EEtherCATState
    {
        /// <summary>
        /// Values ascend through the startup sequence toward OP, but BOOT at 2 is a separate
        /// firmware upgrade state, not a step between PREOP and SAFEOP.
        /// </summary>
        ECATState_INIT = 0,             // Initialisation
        ECATState_PREOP = 1,             // Pre Operational
        ECATState_BOOT = 2,             // Firmware upgrade
        ECATState_SAFEOP = 3,             // Safe Operational
        ECATState_OP = 4              // Operational
    };
}
