/*
 * Bundles the controller setup the server works with: a validity flag that gates session start,
 * the connection kind, the motion parameters and which optional devices are attached.
 */
using System;
using Vallerix.Cmm.Server.Devices.Interface;

namespace Vallerix.Cmm.Server.Devices
{
    public struct CMM_CONF
    {
        public Boolean valid;

        public WPC_CONNECTION connection;
        public MOVE_PARAM moveParam;

        public Boolean IsPHAttached;
        public Boolean IsLineScannerAttached;

        /// <summary>
        /// Starts valid and socket-connected, with blending on and neither a probe head nor a line
        /// scanner attached.
        /// </summary>
        public static CMM_CONF Empty()
        {
            CMM_CONF t = new CMM_CONF();

            t.valid          = true;
            t.connection     = WPC_CONNECTION.CONN_SOCKET;
            t.moveParam      = MOVE_PARAM.Empty();
            t.IsPHAttached         = false;
            t.IsLineScannerAttached = false;

            return t;
        }
    }
}
