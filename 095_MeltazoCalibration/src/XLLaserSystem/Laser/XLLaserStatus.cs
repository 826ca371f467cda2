using System;

namespace Meltazo.Calibration.XLLaserSystem.Laser
{
    /// <summary>
    /// Encapsulates the XL laser states.
    /// </summary>
    [Flags]
    public enum XLLaserStatus
    {
        /// <summary>
        /// Data type is none available.
        /// </summary>
        None = 0x000000,
        /// <summary>
        /// Data type.
        /// </summary>
        PacketType = 0x0000003,
        /// <summary>
        /// Data loss.
        /// </summary>
        DataLoss = 0x0000004,
        /// <summary>
        /// Long range selected.
        /// </summary>
        LongRangeSelected = 0x0000008,
        /// <summary>
        /// Slow sample rate.
        /// </summary>
        SlowSampleRate = 0x0000010,
        /// <summary>
        /// Filter option.
        /// </summary>
        FilterOption = 0x0000060,
        /// <summary>
        /// Reset in progress.
        /// </summary>
        ResetInProgress = 0x0000080,
        /// <summary>
        /// Low beam.
        /// </summary>
        BeamLow = 0x0000100,
        /// <summary>
        /// Beam lost.
        /// </summary>
        BeamLoss = 0x0000200,
        /// <summary>
        /// Status of the <see cref="XLLaserState"></see>.
        /// </summary>
        LaserState = 0x0001C00,
        /// <summary>
        /// Overspeed.
        /// </summary>
        Overspeed = 0x0002000,
        /// <summary>
        /// Saturation.
        /// </summary>
        Saturation = 0x0004000,
        /// <summary>
        /// Unstable.
        /// </summary>
        Unstable = 0x0008000,
        /// <summary>
        /// Counter overflow.
        /// </summary>
        CounterOverflow = 0x0010000,
        /// <summary>
        /// Differentiator overflow.
        /// </summary>
        DifferencerOverflow = 0x0020000,
        /// <summary>
        /// Filter overflow.
        /// </summary>
        FilterOverflow = 0x0040000,
        /// <summary>
        /// Summer overflow.
        /// </summary>
        SummerOverflow = 0x0080000,
        /// <summary>
        /// Analog output overflow.
        /// </summary>
        AnalogOutputOverflow = 0x0100000,
        /// <summary>
        /// Quadrature output overflow.
        /// </summary>
        QuadratureOutputOverflow = 0x0200000,
        /// <summary>
        /// Overflow.
        /// </summary>
        Overflow = 0x03F0000,
        /// <summary>
        /// Unlatched beam loss.
        /// </summary>
        UnlatchedBeamLoss = 0x1000000,
    }
}
