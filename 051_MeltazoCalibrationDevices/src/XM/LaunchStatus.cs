using System;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Devices.XM
{
    /// <summary>
    /// Enumeration of specific bits within the status byte of the launch datapacket. See page 11 of Public_Mini_USB_Data_Format_4.pdf
    /// </summary>
    [SuppressMessage("Microsoft.Design", "CA1028:EnumStorageShouldBeInt32", Justification = "There can only be sixteen, the max size of the data type in the struct.")]
    [Flags]
    public enum LaunchStatus : ushort
    {
        /// <summary>
        /// The columns are aligned to show bit positions; bits 8 to 11 and bit 13 are not defined.
        /// </summary>
        None =             0,

        /// <summary>
        /// Launch detecting beam during preheat mode; in this case the range of measurement is restricted.
        /// </summary>
        Preheat =          1 << 0,

        /// <summary>
        /// Launch Wavelength Stabilisation unstable
        /// </summary>
        Unstable =         1 << 1,

        /// <summary>
        /// Launch has determined a beam break.
        /// </summary>
        BeamBreak =        1 << 2,

        /// <summary>
        /// Launch has measured a mirror preceding the Receiver at a speed greater than 4 m/s.
        /// </summary>
        Overspeed =        1 << 3,

        /// <summary>
        /// Launch has determined the Receiver level to be saturated
        /// </summary>
        Saturation =       1 << 4,

        /// <summary>
        /// The diode servo has tripped this is likely to be caused by ambient light in sensor aperture.
        /// </summary>
        DiodeTripped =     1 << 5,

        /// <summary>
        /// Launch has detected a Laser error.
        /// </summary>
        LaserError =       1 << 6,

        /// <summary>
        /// The received intensity is too low for accurate measurement resulting in degraded performance.
        /// </summary>
        BeamLow =          1 << 7,

        /// <summary>
        /// Launch is receiving bad bad checksum packets from the Receiver. This could indicate the launch
        /// and receiver are out of sync. This bit is reset once a good packet is received.
        /// </summary>
        BadChecksum =      1 << 12,

        /// <summary>
        /// The trigger display pulse has occurred in the 40ms sample window.
        /// </summary>
        Triggered =        1 << 14,

        /// <summary>
        /// The USB buffer has overflowed and data has been lost.
        /// </summary>
        BufferOverflow =   1 << 15,

        /// <summary>
        /// Indicates that some error or warning bit in the packet is set, but may not necessarily indicate an error state.
        /// </summary>
        Error = DiodeTripped | BeamBreak | Overspeed | BadChecksum | BufferOverflow | LaserError,

        // The names the capture program uses for the same flags.
        LaunchPreheat = Preheat,
        LaunchUnstable = Unstable,
        LaunchBeamBreak = BeamBreak,
        LaunchOverspeed = Overspeed,
        LaunchDiodeTripped = DiodeTripped,
        LaunchLaserError = LaserError,
        LaunchBeamLow = BeamLow,
        LaunchBadChecksum = BadChecksum,
        LaunchBufferOverflow = BufferOverflow,
        LaunchBadTwinData = BadChecksum,
        LaserBeamBreak = BeamBreak,
        BeamBlocked = BeamBreak,
        LaserBeamLow = BeamLow,
        VeryLowSignal = BeamLow,
        LaserDiodeTripped = DiodeTripped,
        LaserOverspeed = Overspeed,
        MaxSpeedExceeded = Overspeed,
        LaserUnstable = Unstable,
        LaserNotLocked = Unstable,
        Preheating = Preheat,
        PreheatStabilisation = Preheat,
        LaserWarmingUp = Preheat,
        DataLoss = BufferOverflow,
        CommsError = BadChecksum,

        // Flags the capture program reads that the documented packet format leaves undefined
        // (bits 8 to 11 and 13); a unit that follows that format never sets them.
        Busy =             1 << 8,
        OverheatDanger =   1 << 9,
        BadIpStatus =      1 << 10,
        BadOpdStatus =     1 << 11,
        LaunchBadSignal =  1 << 13
    }
}
