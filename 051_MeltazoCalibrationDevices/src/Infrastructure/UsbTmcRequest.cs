using System.Linq;

namespace Meltazo.Calibration.Devices.Infrastructure
{
    // Constants from USBTMC specification 'usbtmc_1_00.pdf'
    // Section 3.83 bRequest values
    public static class UsbTmcRequest
    {
        /// <summary>
        /// bRequest codes for the abort sequence: initiate first, then poll the status until it is
        /// not pending.
        /// </summary>
        public const byte INITIATE_ABORT_BULK_IN = (byte)0x03; // USBTMC class specific request
        public const byte CHECK_ABORT_BULK_IN_STATUS = (byte)0x04; // USBTMC class specific request
    }
}
