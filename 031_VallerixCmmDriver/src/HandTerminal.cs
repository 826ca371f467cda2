/*
 * Sends a text command to the Cmc device's hand terminal and turns the outcome into an interface
 * return code, tracing any exception.
 */
using System;
using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Cmm.Driver.Devices;
using Vallerix.Diagnostics;
using Exception = System.Exception;

namespace Vallerix.Cmm.Driver
{
    internal class HandTerminal : CmcHelper, IHandTerminal
    {
        public HandTerminal(Vallerix.Cmm.Driver.Devices.Cmc cmc)
            : base(cmc)
        {
        }

        public tResponse Send(string command, ref string response)
        {
            tResponse ret = new tResponse();

            bool success = false;
            response = "";
            // If the terminal is not configured, nothing is sent and the result is RC_ERROR with
            // an empty response.
            if (cmc.HandTerminal.IsConfigured)
				try
				{
					lock (cmc)
					{
						int s = cmc.HandTerminal.Send(command,ref response);
						// Any non-negative status, including 0, counts as success.
						success = s >= 0;
					}
				}
				catch (Exception e)
				{
					// Logged with event id baseId + 1, here 106002; the call then reports RC_ERROR
					// instead of throwing.
					Trace.TraceEvent(GetType().FullName, version, System.Diagnostics.TraceEventType.Error, baseId + 1, e.ToString());
				}
            if (success)
                ret.Code = RETURN_CODES.RC_OK;
            else
                ret.Code = RETURN_CODES.RC_ERROR;

            return ret;
        }
        static int baseId = 106001;
    }
}
