using Meltazo.IO;
using Meltazo.IO.Usb;
using System;

namespace Meltazo.Calibration.Devices.XM
{
    /// <summary>
    /// USB TMC interface with XM60 overrides
    /// </summary>
    public class XMUsbTmcInterface : Infrastructure.UsbTmcInterface
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="XMUsbTmcInterface" /> class using the endian marshaler supplied.
        /// </summary>
        /// <param name="endianMarshaler">The endian marshaler.</param>
        public XMUsbTmcInterface(IEndianMarshaler endianMarshaler)
            : base(endianMarshaler)
        {
        }

        /// <summary>
        /// Called when initializing the in pipe is completed. The intention is to allow USBTMC devices
        /// to read the zero length sync packet sent by new connections.
        /// </summary>
        /// <param name="pipe">The pipe.</param>
        protected override void OnInitializingInPipe(IReadPipe pipe)
        {
            // Runs while the in pipe is being set up, before any other reads, so the sync packet
            // is not mistaken for a response.
            ReadZeroLengthSyncPacket(pipe);
        }

        private static void ReadZeroLengthSyncPacket(IReadPipe pipe)
        {
            // A one-byte buffer is used because zero-length buffers cannot be allocated; a
            // zero-byte read is the expected result.
            var buffer = new byte[1]; // Expecting no response /can't allocate zero length buffers

            // Read the response and check the result is none
            if (pipe.ReadAsync(buffer, 0, 1).Result != 0)
            {
                // Any data in place of the zero-length packet makes the pipe setup fail.
                throw new InvalidOperationException();
            }
        }
    }
}
