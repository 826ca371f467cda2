/*
 * Status values for a sensor port. Zero is PS_VALID_RESPONSE, and the other four name cases with
 * no valid reading.
 */
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Devices.XC
{
    [SuppressMessage("Microsoft.Design", "CA1027:MarkEnumsWithFlags", Justification = "Not defined in firmware.")]
    public enum XCPortStatus
    {
        PS_VALID_RESPONSE = 0,
        PS_NOT_POLLED = 1,
        PS_NO_RESPONSE = 2,
        PS_TIMED_OUT = 3,
        PS_NOT_SUPPORTED = 4
    }
}
