using System;
using Meltazo.Calibration.Instrumentation;


namespace Meltazo.Calibration.XLLaserSystem.Laser
{
    /// <summary>
    /// Encapsulates the error conditions.
    /// </summary>
    [Flags]
    public enum XLInstrumentErrorKinds
    {
        /// <summary>
        /// No error.
        /// </summary>
        None = 0x00000000,
        /// <summary>
        /// Preheat.
        /// </summary>
        Preheat = 0x00000001,
        /// <summary>
        /// Data loss.
        /// </summary>
        DataLoss = 0x00000002,
        /// <summary>
        /// Beam low.
        /// </summary>
        BeamLow = 0x00000004,
        /// <summary>
        /// Beam loss.
        /// </summary>
        BeamLoss = 0x00000008,
        /// <summary>
        /// Over speed.
        /// </summary>
        Overspeed = 0x00000010,
        /// <summary>
        /// Saturation.
        /// </summary>
        Saturation = 0x00000020,
        /// <summary>
        /// Unstable.
        /// </summary>
        Unstable = 0x00000040,
        /// <summary>
        /// Overflow.
        /// </summary>
        Overflow = 0x00000080,
        /// <summary>
        /// Not available.
        /// </summary>
        NotAvailable = 0x00000100,
        /// <summary>
        /// Communications error.
        /// </summary>
        CommunicationsError = 0x00000200,
        /// <summary>
        /// A warning.  Data may not be accurate.
        /// </summary>
        Warning = (BeamLow | Saturation),
        /// <summary>
        /// Not Ready.
        /// </summary>
        NotReady = (Preheat | NotAvailable),
        /// <summary>
        /// The mask for an error.
        /// </summary>
        Error = ~(BeamLow | Saturation),

        // The names the DX10 adaptor's reading uses for the same conditions.
        BeamBright = Saturation,
        LowLaserSignal = BeamLow,
        HighSpeedError = Overspeed,
        FringeFrequency = Unstable,
        NoLaserLight = BeamLoss,
        NotRespondingError = NotAvailable,
        Alarm = CommunicationsError,
        InvalidValue = Overflow,
    }
}
