using System.Linq;

namespace Meltazo.Calibration.Devices.Infrastructure
{
    // Constants from USBTMC specification 'usbtmc_1_00.pdf'
    // Section 3.82 MsgID values
    public static class UsbTmcMessageId
    {
        /// <summary>
        /// Message IDs go in byte 0 of the bulk header.
        /// </summary>
        public const byte DEV_DEP_MSG_OUT = (byte)1; // USBTMC device dependent message for data transmission
        public const byte REQUEST_DEV_DEP_MSG_IN = (byte)2; // USBTMC request for a device dependent message in
        /// <summary>
        /// Used here as the bRequest of a vendor control request to start streaming.
        /// </summary>
        public const byte DEV_DEP_STREAM_IN = (byte)128; // USBTMC device dependent message stream in (class specific request)
    }
}
