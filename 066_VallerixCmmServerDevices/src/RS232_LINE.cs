/*
 * Describes a serial link by port number, baud rate and line protocol; Default() gives port 1 at
 * 38400 baud with PROT_1.
 */
using System;
using Vallerix.Cmm.Server.Devices.Interface;

namespace Vallerix.Cmm.Server.Devices
{
    public struct RS232_LINE
    {
        public Int32 port;
        public Int32 baudRate;

        public LINE_PROTOCOL protocol;

        public static RS232_LINE Default()
        {
            return new RS232_LINE() { port = 1, baudRate = 38400, protocol = LINE_PROTOCOL.PROT_1 };
        }
    }
}
