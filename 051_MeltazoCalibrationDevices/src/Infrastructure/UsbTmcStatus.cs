/*
 * Names USBTMC status bytes; UsbTmcStreamInterface casts the first reply byte of each abort
 * request to this enum and compares it with StatusSuccess or StatusPending.
 */
namespace Meltazo.Calibration.Devices.Infrastructure
{
    /* http://www.usb.org/developers/tmc/usbtmc11.pdf */

    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1027:MarkEnumsWithFlags")]
    public enum UsbTmcStatus
    {
        None = 0x00,
        StatusSuccess = 0x01,
        StatusPending = 0x02,
        StatusFailed = 0x80,
        StatusTransferNotInProgress = 0x81,
        StatusSplitInProgress = 0x83,
        StatusSplitNotInProgress = 0x82,
    }
}
