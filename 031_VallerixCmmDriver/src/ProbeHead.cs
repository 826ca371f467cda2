/*
 * Sends a command string to the controller's probe head while holding a lock on the controller,
 * and reduces the driver's integer result to RC_OK or RC_ERROR. Exceptions are traced rather than
 * thrown.
 */
using System;
using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Cmm.Driver.Devices;
using Vallerix.Diagnostics;

namespace Vallerix.Cmm.Driver
{
    /// <summary>
    /// Forwards probe-head commands to the probe head driver and reduces the outcome to success or
    /// failure.
    /// </summary>
    internal class ProbeHead : CmcHelper, IProbeHead
    {
        public ProbeHead(Vallerix.Cmm.Driver.Devices.Cmc cmc)
            : base(cmc)
        {
        }

        public tResponse Send(string command, ref string response)
        {
            tResponse ret = new tResponse();

            bool success = false;
            // Cleared up front, so that when the head is not configured the caller gets an empty
            // string, not its earlier text.
            response = "";
            if (cmc.ProbeHead.IsConfigured)
                try
                {
                    lock (cmc)
                    {
                        int s = cmc.ProbeHead.Send(command, ref response);
                        // Any non-negative result counts as success, so 0 or 3 give RC_OK and -1
                        // gives RC_ERROR.
                        success = s >= 0;
                    }
                }
                catch (System.Exception e)
                {
                    Trace.TraceEvent(GetType().FullName, version, System.Diagnostics.TraceEventType.Error, baseId + 1, e.ToString());
                }
            if (success)
                ret.Code = RETURN_CODES.RC_OK;
            else
                ret.Code = RETURN_CODES.RC_ERROR;

            return ret;
        }
        static int baseId = 106002;
    }
}
