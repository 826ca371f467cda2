/*
 * Bit layout of an XL status word. It mixes single-bit flags with the multi-bit fields PacketType,
 * FilterOption and LaserState, which are masks. HasFlag on one of these masks is true only when
 * every bit in it is set.
 */
using System;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Devices.XL
{
    [SuppressMessage("Microsoft.Usage", "CA2217:DoNotMarkEnumsWithFlags", Justification = "The enum contains a list of states that can occur together and is therefore suited to flags.")]
    [Flags]
    public enum XLLaserStatus
    {
        None = 0,
        PacketType = 0b11,
        DataLoss = 1 << 2,
        LongRangeSelected = 1 << 3,
        SlowSampleRate = 1 << 4,
        /// <summary>
        /// A two-bit field at bits 5 and 6; mask it, then shift right by 5 to read it.
        /// </summary>
        FilterOption = /* -----------*/ 0b11 << 5,
        ResetInProgress = 1 << 7,
        BeamLow = 1 << 8,
        BeamLoss = 1 << 9,
        /// <summary>
        /// Bits 10 to 12. Mask, then shift right by 10 to get an XLLaserState; for example, 0x1C00
        /// gives 7, which is Stable.
        /// </summary>
        LaserState = /* ----- */ 0b111 << 10,
        Overspeed = 1 << 13,
        Saturation = 1 << 14,
        Unstable = 1 << 15,
        CounterOverflow = 1 << 16,
        DifferencerOverflow = 1 << 17,
        FilterOverflow = 1 << 18,
        SummerOverflow = 1 << 19,
        AnalogOutputOverflow = 1 << 20,
        QuadratureOutputOverflow = 1 << 21,
        /// <summary>
        /// Covers bits 16 to 21, so (status &amp; Overflow) != 0 detects any one of the six
        /// overflows.
        /// </summary>
        Overflow = CounterOverflow | DifferencerOverflow | FilterOverflow | SummerOverflow | AnalogOutputOverflow | QuadratureOutputOverflow,
        UnlatchedBeamLoss = 1 << 24
    }
}
