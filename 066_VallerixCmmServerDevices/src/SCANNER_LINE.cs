/*
 * Holds the host string for the line scanner link; Default() fills in a fixed host value.
 */
using System;
using Vallerix.Cmm.Server.Devices.Interface;

namespace Vallerix.Cmm.Server.Devices
{
    public struct SCANNER_LINE
    {
        public String host;

        public static SCANNER_LINE Default()
        {
            return new SCANNER_LINE() { host = "203.0.113.10.1.1" };
        }
    }
}
