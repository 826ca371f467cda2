/*
 * Bit layout of the receiver status word. Single-bit flags sit alongside the multi-bit masks Mode,
 * Saturation, Error and Warning, and many alias names share values with earlier members. Because
 * of these aliases, ToString or Enum.GetName on such a value may return any of the names that
 * share it. Test the composite masks with a bitwise AND against zero, not with HasFlag, which
 * requires every bit in the mask.
 */
using System;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Devices.XM
{
    [SuppressMessage("Microsoft.Design", "CA1028:EnumStorageShouldBeInt32", Justification = "The status word has 20 bits, too wide for an int.")]
    [Flags]
    public enum ReceiverStatus : uint
    {
        None =                 0,
        IntensityUnstable =    1 << 0,
        BeamBreak =            1 << 1,
        BeamLow =              1 << 2,
        AmbientHigh =          1 << 3,
        BlankPulseSampled =    1 << 4,
        DiodeOneSampled =      1 << 5,
        DiodeTwoSampled =      1 << 6,
        /// <summary>
        /// Bits 4 to 6 (0x70), the same bits as BlankPulseSampled, DiodeOneSampled and
        /// DiodeTwoSampled together.
        /// </summary>
        Mode =                   0b111 << 4,
        StartOfMessage =       1 << 7,
        EndOfMessage =         1 << 8,
        SaturationX1 =         1 << 9,
        SaturationX2 =         1 << 10,
        SaturationY1 =         1 << 11,
        SaturationY2 =         1 << 12,
        SaturationR =          1 << 13,
        /// <summary>
        /// Bits 9 to 13, which is exactly SaturationX1 through SaturationR.
        /// </summary>
        Saturation =             0b11111 << 9,
        Triggered =            1 << 14,
        LockFailed =           1 << 15,
        NotAvailable =         1 << 16,
        BatteryLow =           1 << 17,
        Timeout =              1 << 18,
        BufferOverflow =       1 << 19,
        Failed =               1 << 20,
        ConfigWarning =        1 << 21,
        /// <summary>
        /// For example, a status of BeamBreak | BatteryLow (0x20002) gives a nonzero result when
        /// ANDed with Error, because of BeamBreak, and also when ANDed with Warning, because of
        /// BatteryLow.
        /// </summary>
        Error = BeamBreak | LockFailed | NotAvailable | Timeout | BufferOverflow | Failed,
        /// <summary>
        /// Includes the whole Saturation mask, so any one saturation bit counts as a warning.
        /// </summary>
        Warning = IntensityUnstable | BeamLow | AmbientHigh | Saturation | BatteryLow,

        // The names the capture program uses for the same flags.
        ReceiverBeamBreak = BeamBreak,
        ReceiverBeamLow = BeamLow,
        ReceiverAmbientHigh = AmbientHigh,
        ReceiverSaturateAmbient = SaturationX1,
        ReceiverSaturatePitch = SaturationX2,
        ReceiverSaturateRollA = SaturationY1,
        ReceiverSaturateRollB = SaturationY2,
        ReceiverRollSaturation = SaturationR,
        ReceiverLockFailed = LockFailed,
        ReceiverNotAvailable = NotAvailable,
        ReceiverBatteryLow = BatteryLow,
        ReceiverBufferOverflow = BufferOverflow,
        /// <summary>
        /// An alias for the six-bit Error mask, not for a single flag.
        /// </summary>
        ReceiverError = Error,
        ReceiverDetatched = NotAvailable,
        ReceiverSignalLost = BeamBreak,
        ReceivedSignalTooWeak = BeamLow,
        Signal4SumTooLow = BeamLow,
        BatteryWarning = BatteryLow,
        Sampling = BlankPulseSampled,
        Xt1 = DiodeOneSampled,
        Xt2 = DiodeTwoSampled,
        Saturation1A = SaturationX1,
        Saturation1B = SaturationX2,
        Saturation2A = SaturationY1,
        Saturation2B = SaturationY2,
        RollSaturation = SaturationR,
        SaturationRM = SaturationR,

        // Flags the capture program reads that the documented status word does not define; a
        // receiver that follows that format never sets them.
        QuadrantSensor =            1 << 22,
        SynchronisationBit =        1 << 23,
        RxBadTwinReceived =         1 << 24,
        ReceivedSignalTooStrong =   1 << 25,
        ReceiverNotFacingLauncher = 1 << 26,
        TooBackwardOfBeam =         1 << 27,
        BatteryCritical =           1 << 28,
        ExcessiveTemperature =      1 << 29
    }
}
