/*
 * Port numbers for the six XC sensors, listed in the same order as the GET_PORT command codes,
 * which are each 16 higher.
 */
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Devices.XC
{
    /// <summary>
    /// Port numbers from the device.
    /// </summary>
    [SuppressMessage("Microsoft.Design", "CA1027:MarkEnumsWithFlags", Justification = "Not defined in firmware.")]
    public enum XCPortNumber
    {
        PORT_AT = 0,
        PORT_MT1 = 1,
        PORT_MT2 = 2,
        PORT_MT3 = 3,
        PORT_AP = 4,
        PORT_RH = 5
    }
}
