/*
 * Accepts a write-raw-data request but writes nothing. When a callback is given, it only sends
 * transaction-completed, never a file name or error.
 */
using System;
using Vallerix.Cmm.Server.Interface;
using Vallerix.Cmm.Driver.Interface;

namespace Vallerix.Cmm.Server.Ipp
{
    public class RawDataPslWriter : IRawDataWriter
    {
		public event Action<string> o_Error;

        public void i_WriteRawDataFile(Command cmd, Action<Response> rd)
        {
            if (rd != null)
            {
                rd(new Response(cmd.getTag(), Constants.RESPONSE_TRANSACTION_COMPLETED));
            }
        }
    }
}
