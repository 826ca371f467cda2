/*
 * Describes a network link by host and port; Default() gives a fixed host with port 1027.
 */
using System;
using Vallerix.Cmm.Server.Devices.Interface;

namespace Vallerix.Cmm.Server.Devices
{
    public struct SOCKET_LINE
    {
        public Int32  port;
        public String host;

        public static SOCKET_LINE Default()
        {
            return new SOCKET_LINE() { port = 1027, host = "192.168.237.232" };
        }
    }
}
