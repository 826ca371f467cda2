/*
 * Holds one native connection handle in mDeviceId and forwards each device operation to the static
 * ClientSocket wrappers with that handle. Open must come first: it stores the handle on success or
 * -1 on failure. Close hands the handle back to native code and resets it to -1. Most other
 * methods pass whatever handle is stored, and return the native integer status unchanged. Where
 * native code fills a scratch buffer, the result is copied into a new array sized to the count
 * returned. Trace calls record events and raw payloads under ids offset from 5000.
 */
using System;
using System.Reflection;
using System.Text;
using Vallerix.Diagnostics;

namespace Vallerix.Pmac.Client
{
    /// <summary>
    /// An instance shares mDeviceId and data_buffer across all its calls with no locking, so
    /// concurrent calls on one instance work on the same state.
    /// </summary>
    public class Client
    {
        private static string source = Assembly.GetExecutingAssembly().GetName().Name;
        /// <summary>
        /// Assembly version text, passed to every Trace call from this class.
        /// </summary>
        private static string version = Assembly.GetExecutingAssembly().GetName().Version.ToString();
        /// <summary>
        /// Trace ids are offsets from this base. Open logs success as 5007 and failure as 5001, and
        /// Close logs 5008. GetResponse logs the request as 5002 and the reply as 5003.
        /// </summary>
        private static int baseId = 5000;
        /// <summary>
        /// Receive buffer for GetResponse, 16777216 bytes (16 MiB). Its length becomes the maximum
        /// reply size given to the native call. Each reply is copied out, so callers never hold
        /// this array.
        /// </summary>
        private byte[] data_buffer = new byte[16777216];
        /// <summary>
        /// Native handle, or -1 when none is held. IsConnected, Close and the finalizer all test
        /// against -1.
        /// </summary>
        private int mDeviceId = -1;

        public Client()
        {
        }

        /// <summary>
        /// Returns the native result unchanged. A value of zero or more is kept as the handle. A
        /// negative code is turned into text for the error trace.
        /// </summary>
        public int Open(string ip, int port, int htimeout, int ptimeout)
        {
            byte[] msg;
            string errMsg;
            int device = ClientSocket.Open(ip, port, htimeout, ptimeout);
            if (device >= 0)
            {
                mDeviceId = device;
                Trace.TraceEvent(this.GetType().FullName,
                                 version,
                                 System.Diagnostics.TraceEventType.Verbose,
                                 baseId + 7,
                                 "Open ClientSocket device (" + mDeviceId 
                                   + "): " + ip + ", " + port + ", " + htimeout + ", " + ptimeout);
                return device;
            }
            else
            {
                mDeviceId = -1;
                // ErrToString fills msg with the native message bytes, which are decoded as ASCII
                // for the trace text.
                ErrToString(device, out msg);
                errMsg = System.Text.ASCIIEncoding.ASCII.GetString(msg);
                Trace.TraceEvent(this.GetType().FullName,
                                 version,
                                 System.Diagnostics.TraceEventType.Error,
                                 baseId + 1,
                                 "Open ClientSocket error: " + device + " " + errMsg);
                return device;
            }
        }

        /// <summary>
        /// With no handle held this returns 0 without a native call, so a second Close does
        /// nothing. Otherwise it returns the native close status.
        /// </summary>
        public int Close()
        {
            int status = 0;
            if (mDeviceId != -1)
            {
                status = ClientSocket.Close(mDeviceId);
                Trace.TraceEvent(this.GetType().FullName,
                                 version,
                                 System.Diagnostics.TraceEventType.Verbose,
                                 baseId + 8,
                                 "Close ClientSocket device (" + mDeviceId + ")");
                // Clearing the handle after closing keeps the finalizer from closing it again.
                mDeviceId = -1;
            }
            return status;
        }

        /// <summary>
        /// Sends outstr and reads the reply into data_buffer. Returns the reply length, with
        /// response left null when that length is zero or negative. For example, a 12-byte reply
        /// returns 12 and a new 12-byte array copied from the front of data_buffer.
        /// </summary>
        public int GetResponse(byte[] outstr, out byte[] response)
        {
            Trace.TraceData(this.GetType().FullName,
                             version,
                             System.Diagnostics.TraceEventType.Verbose,
                             baseId + 2,
                             outstr);

            int length = ClientSocket.GetResponse(mDeviceId, outstr, ref data_buffer);
            response = null;
            if (length > 0)
            {
                response = new byte[length];
                Array.Copy(data_buffer, response, length);
            }
            else
            {
                response = null;
            }

            // When no bytes came back, the reply trace receives null.
            Trace.TraceData(this.GetType().FullName,
                             version,
                             System.Diagnostics.TraceEventType.Verbose,
                             baseId + 3,
                             response);

            return length;
        }

        public int Flush()
        {
            int retval = ClientSocket.Flush(mDeviceId);
            return retval;
        }

        public int WriteBuffer(byte[] outstr)
        {
            Trace.TraceData(this.GetType().FullName,
                             version,
                             System.Diagnostics.TraceEventType.Verbose,
                             baseId + 4,
                             outstr);

            int retval = ClientSocket.WriteBuffer(mDeviceId, outstr);
            return retval;
        }

        /// <summary>
        /// ClientSocket passes data.Length as the count, so the caller picks how many bytes to read
        /// by sizing the array. The bytes are written into that same array.
        /// </summary>
        public int GetMem(ref byte[] data, int offset)
        {
            int retval = ClientSocket.GetMem(mDeviceId, ref data, offset);
            return retval;
        }

        /// <summary>
        /// Writes all of data at offset; the byte count comes from data.Length.
        /// </summary>
        public int SetMem(byte[] data, int offset)
        {
            int retval = ClientSocket.SetMem(mDeviceId, data, offset);
            return retval;
        }

        public int SetBits(uint mask, int offset, int length, uint par)
        {
            int retval = ClientSocket.SetBits(mDeviceId, mask, offset, length, par);
            return retval;
        }

        public int GetVer(ref ushort major, ref ushort minor, ref ushort revision)
        {
            int retval = ClientSocket.GetVer(mDeviceId, ref major, ref minor, ref revision);
            return retval;
        }

        public int GetCommProp(ref uint ipaddr, ref uint subnet, ref int timeout)
        {
            int retval = ClientSocket.GetCommProp(mDeviceId, ref ipaddr, ref subnet, ref timeout);
            return retval;
        }

        public int SetCommProp(uint ipaddr, uint subnet, int timeout)
        {
            int retval = ClientSocket.SetCommProp(mDeviceId, ipaddr, subnet, timeout);
            return retval;
        }

        public int Reset()
        {
            int retval = ClientSocket.Reset(mDeviceId);
            return retval;
        }

        /// <summary>
        /// Copies the native message out of a 200-byte scratch array into one sized to the returned
        /// count n. data stays null when n is zero or negative. No handle is used, so this works
        /// before Open.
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
        /// Reads up to 4000 ints through a scratch array, then copies the n returned into a
        /// right-sized array. That array is null when n &lt;= 0, and it is what gets traced.
        /// </summary>
        public int GetDPRAMQueue(out int[] data)
        {
            int n;
            int[] tmp = new int[4000];
            n = ClientSocket.GetDPRAMQueue(mDeviceId, ref tmp);
            
            data = null;
            if (n > 0)
            {
                data = new int[n];
                Array.Copy(tmp, data, n);
            }

            Trace.TraceData(this.GetType().FullName,
                             version,
                             System.Diagnostics.TraceEventType.Verbose,
                             baseId + 5,
                             data);

            return n;
        }

        /// <summary>
        /// ClientSocket rejects an empty array with -249 before any native call. Tracing happens
        /// after the call, so values written back through the [In, Out] import are what gets
        /// logged.
        /// </summary>
        public int PutDPRAMQueue(ref int[] data)
        {
            int retval = ClientSocket.PutDPRAMQueue(mDeviceId, ref data);

            Trace.TraceData(this.GetType().FullName,
                             version,
                             System.Diagnostics.TraceEventType.Verbose,
                             baseId + 6,
                             data);
            return retval;
        }

        /// <summary>
        /// Registration takes no handle, so it does not depend on Open.
        /// </summary>
        public int RegisterEventProc(PMACEVENTPROC evproc)
        {
            int retval = ClientSocket.RegisterEventProc(evproc);
            return retval;
        }

        /// <summary>
        /// eventid goes by ref through to the native call, which may write an id back. StartEvent,
        /// StopEvent and UninstallEvent each take an event id argument.
        /// </summary>
        public int InstallMailBoxEvent(ref int eventid, int checkoffset, int offsetsend, int lensend)
        {
            int retval = ClientSocket.InstallMailBoxEvent(mDeviceId,
                                                          ref eventid,
                                                          checkoffset,
                                                          offsetsend,
                                                          lensend);
            return retval;
        }

        public int InstallCANEvent(ref int eventid, int checkoffset, int canid)
        {
            int retval = ClientSocket.InstallCANEvent(mDeviceId, ref eventid, checkoffset, canid);
            return retval;
        }

        public int InstallUnSolEvent()
        {
            int retval = ClientSocket.InstallUnSolEvent(mDeviceId);
            return retval;
        }

        public int UnInstallUnSolEvent()
        {
            int retval = ClientSocket.UnInstallUnSolEvent(mDeviceId);
            return retval;
        }

        public int StartEvent(int eventid)
        {
            int retval = ClientSocket.StartEvent(mDeviceId, eventid);
            return retval;
        }

        public int StopEvent(int eventid)
        {
            int retval = ClientSocket.StopEvent(mDeviceId, eventid);
            return retval;
        }

        public int UninstallEvent(int eventid)
        {
            int retval = ClientSocket.UninstallEvent(mDeviceId, eventid);
            return retval;
        }

        public int DeviceId
        {
            get { return mDeviceId; }
        }

        /// <summary>
        /// True whenever a handle is stored, which only a successful Open does. It does not query
        /// the connection itself.
        /// </summary>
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
        /// At collection, closes a handle that is still held, without tracing. Because Close resets
        /// the id to -1, one handle is not closed twice.
        /// </summary>
        ~Client()
        {
            if (mDeviceId != -1)
                ClientSocket.Close(mDeviceId);
        }
    }
}
