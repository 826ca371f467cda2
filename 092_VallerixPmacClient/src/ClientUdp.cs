/*
 * Holds one native UDP handle and forwards the UDP comm-property calls to ClientSocket with it, in
 * the same pattern as Client. Open stores the handle from OpenUdp, or -1 on failure, and traces
 * 5101 on success or 5100 on failure. Close releases the handle through CloseUdp and resets it to
 * -1. GetCommProp, SetCommProp and SetCommMac pass whatever handle is stored, which is -1 before
 * Open.
 */
using System;
using System.Reflection;
using System.Text;
using Vallerix.Diagnostics;

namespace Vallerix.Pmac.Client
{
    public class ClientUdp
    {
        private static string source = Assembly.GetExecutingAssembly().GetName().Name;
        private static string version = Assembly.GetExecutingAssembly().GetName().Version.ToString();
        private static int baseId = 5000;
        /// <summary>
        /// -1 means no handle is held; Close and the finalizer then skip the native close.
        /// </summary>
        private int mDeviceId = -1;

        public ClientUdp()
        {
        }

        /// <summary>
        /// Returns the native result: either a handle of zero or more, or a negative code that is
        /// converted to text for the error trace.
        /// </summary>
        public int Open(int port, int htimeout)
        {
            byte[] msg;
            string errMsg;
            int device = ClientSocket.OpenUdp(port, htimeout);
            if (device >= 0)
            {
                mDeviceId = device;
                Trace.TraceEvent(this.GetType().FullName,
                                 version,
                                 System.Diagnostics.TraceEventType.Verbose,
                                 baseId + 101,
                                 "Open ClientSocket UDP device (" + mDeviceId 
                                   + "): " + port + ", " + htimeout);
                return device;
            }
            else
            {
                mDeviceId = -1;
                ErrToString(device, out msg);
                errMsg = System.Text.ASCIIEncoding.ASCII.GetString(msg);
                Trace.TraceEvent(this.GetType().FullName,
                                 version,
                                 System.Diagnostics.TraceEventType.Error,
                                 baseId + 100,
                                 "Open ClientSocket UDP error: " + device + " " + errMsg);
                return device;
            }
        }
        
        public int Close()
        {
            int status = 0;
            if (mDeviceId != -1)
            {
                status = ClientSocket.CloseUdp(mDeviceId);
                // Uses the same trace id, 5008, as Client.Close; only the message text marks it as
                // UDP.
                Trace.TraceEvent(this.GetType().FullName,
                                 version,
                                 System.Diagnostics.TraceEventType.Verbose, 
                                 baseId + 8, 
                                 "Close ClientSocket UDP device (" + mDeviceId + ")");
                mDeviceId = -1;
            }
            return status;
        }

        /// <summary>
        /// Works like Client.ErrToString: it copies n bytes out of a 200-byte scratch array and
        /// leaves data null when n &lt;= 0.
        /// </summary>
        public int ErrToString(int errorCode, out byte[] data)
        {
            int n;
            byte[] tmp = new byte[200];
            n = ClientSocket.ErrToString(errorCode, ref tmp);
            
            data = null;
            if (n > 0)
            {
                data = new byte[n];
                Array.Copy(tmp, data, n);
            }
            return n;
        }

        /// <summary>
        /// s is filled in place, so its size is chosen by the caller.
        /// </summary>
        public int GetCommProp(ref byte[] s)
        {
            int retval = ClientSocket.GetCommPropUdp(mDeviceId, ref s);
            return retval;
        }

        public int SetCommProp(string ipaddr, string subnet, string macaddr)
        {
            int retval = ClientSocket.SetCommPropUdp(mDeviceId, ipaddr, subnet, macaddr);
            return retval;
        }

        public int SetCommMac(string macaddr, string macaddrnew)
        {
            int retval = ClientSocket.SetCommMacUdp(mDeviceId, macaddr, macaddrnew);
            return retval;
        }

        public int DeviceId
        {
            get { return mDeviceId; }
        }

        public bool IsConnected
        {
            get
            {
                if (mDeviceId != -1)
                    return true;
                return false;
            }
        }

        /// <summary>
        /// At finalization, closes a UDP handle that is still held, without tracing. The reset to
        /// -1 in Close keeps it from closing twice.
        /// </summary>
        ~ClientUdp()
        {
            if (mDeviceId != -1)
                ClientSocket.CloseUdp(mDeviceId);
        }
    }
}
