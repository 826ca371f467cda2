using System.Linq;

namespace Meltazo.Calibration.Devices.Infrastructure
{
    // Constants from UsbIoApi.h in the USB IO library.
    public static class UsbTmcRequestFlags
    {
        /// <summary>
        /// Flag value from the USB IO library allowing short transfers.
        /// </summary>
        public const int USBIO_SHORT_TRANSFER_OK = 0x00010000;
    }
}
