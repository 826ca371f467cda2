/*
 * Gives managed callers access to a native socket library for a motion controller. Client and
 * ClientUdp each keep one integer device handle, and every call passes that handle through the
 * static ClientSocket class to a DllImport entry point. Open must run first and stores the handle;
 * Close releases it and puts back the -1 sentinel, which IsConnected and the error lookup both
 * test. Where the native side fills a buffer, the wrappers pass it a fixed-size array and copy
 * only the returned count into a new array, giving null when that count is zero or negative.
 * ClientSocket also decodes a raw gathered-data byte block into doubles, and the instance methods
 * write trace records keyed by baseId plus an offset.
 */
using System;
using System.Linq;
using System.Text;
using System.Runtime.InteropServices;
using System.Reflection;
using Vallerix.Cmm.Driver.Interface;
using Vallerix.Diagnostics;
using TraceEventType = System.Diagnostics.TraceEventType;

namespace Vallerix.Pmac.Client
{
    public class Client
    {
        private static string source = Assembly.GetExecutingAssembly().GetName().Name;
        /// <summary>
        /// Assembly version string, passed to every trace record this class writes.
        /// </summary>
        private static string version = Assembly.GetExecutingAssembly().GetName().Version.ToString();
        /// <summary>
        /// Base for trace event ids. Each call site adds its own offset, so an open failure logs
        /// 5001 and a close logs 5008.
        /// </summary>
        private static int baseId = 5000;

        /// <summary>
        /// Native device handle, -1 while no connection is open. Every forwarding method passes it
        /// on unchanged, so a call made before Open or after Close reaches the native side with -1.
        /// </summary>
        private int mDeviceId = -1;
        /// <summary>
        /// Receive buffer of 2^24 bytes, reused by every GetResponse call on this instance. Its
        /// full length is offered to the native side as the maximum reply size, and each call
        /// overwrites it.
        /// </summary>
        private byte[] data_buffer = new byte[16777216];

        public Client()
        {
        }

        /// <summary>
        /// Connects through the native open call. A result of zero or more is the handle and is
        /// kept. A negative result is an error code: it is looked up as text, written to the trace
        /// and then returned unchanged.
        /// </summary>
        public int Open(string ip, int port, int htimeout, int ptimeout)
        {
            int res = ClientSocket.Open(ip, port, htimeout, ptimeout);
            if (res >= 0)
            {
                mDeviceId = res;

                // Verbose record carrying the new handle and all four open arguments.
                Trace.TraceEvent(this.GetType().FullName, Client.version, TraceEventType.Verbose,
                    Client.baseId + 7, "Open ClientSocket device (" + mDeviceId + "): " + ip + ", " + port +
                    ", " + htimeout + ", " + ptimeout);
            }
            else
            {
                byte[] message;
                string strErr;

                // The handle is reset before the lookup so that ErrToString takes its no-device
                // branch and asks for the text of the code without a handle, instead of using one
                // that failed to open.
                mDeviceId = -1;
                ErrToString(res, out message);
                // A failed lookup leaves message null, which becomes an empty string so the trace
                // text can still be built.
                strErr = (message != null) ? Encoding.ASCII.GetString(message) : string.Empty;

                Trace.TraceEvent(this.GetType().FullName, Client.version, TraceEventType.Error,
                    Client.baseId + 1, "Open ClientSocket error: " + res + " " + strErr);
            }
            return res;
        }

        /// <summary>
        /// With no handle open this does nothing and returns 0, so a second Close has no effect.
        /// Otherwise it returns the native close result and sets the handle back to -1, whatever
        /// that result was.
        /// </summary>
        public int Close()
        {
            int res = 0;
            if (mDeviceId != -1)
            {
                res = ClientSocket.Close(mDeviceId);

                Trace.TraceEvent(this.GetType().FullName, Client.version, TraceEventType.Verbose,
                    Client.baseId + 8, "Close ClientSocket device (" + mDeviceId + ")");

                mDeviceId = -1;
            }
            return res;
        }

        /// <summary>
        /// Sends outstr and waits for the reply. The reply lands in the shared 16 MB buffer and
        /// only the returned number of bytes is copied out, so a 12-byte reply gives a response of
        /// length 12. A zero or negative return leaves response null and is passed back as the
        /// status.
        /// </summary>
        public int GetResponse(byte[] outstr, out byte[] response)
        {
            Trace.TraceData(this.GetType().FullName, Client.version, TraceEventType.Verbose,
                Client.baseId + 2, outstr);

            int length = ClientSocket.GetResponse(mDeviceId, outstr, ref this.data_buffer);

            response = null;

            if (length > 0) {
                response = new byte[length];
                Array.Copy(data_buffer, response, length);
            }
            else
            {
                response = null;
            }

            // Logs the copied reply, which is null when nothing was received.
            Trace.TraceData(this.GetType().FullName, Client.version, TraceEventType.Verbose,
                Client.baseId + 3, response);

            return length;
        }

        /// <summary>
        /// Flushes the client send and receive buffers 
        /// </summary>
        /// <returns>Positive number indicating the number of bytes flushed from the receive buffer
        /// client socket</returns>
        public int Flush()
        {
            return ClientSocket.Flush(mDeviceId);
        }

        /// <summary>
        /// Sends an entire UMAC data buffer without waiting for a response. The data buffer for a Client object
        /// is 2^24 bytes long (16MB).
        /// </summary>
        /// <param name="outstr">The data buffer to write, minus the preamble and the CRC</param>
        /// <returns>The number of bytes written to the client's send buffer.</returns>
        public int WriteBuffer(byte[] outstr)
        {
            Trace.TraceData(this.GetType().FullName, Client.version, TraceEventType.Verbose,
                Client.baseId + 4, outstr);

            // The bytes are traced first and then sent. The native return value is passed straight
            // back.
            return ClientSocket.WriteBuffer(mDeviceId, outstr);
        }

        /// <summary>
        /// The three ref arguments are filled by the native side; the integer result is its status.
        /// </summary>
        public int GetVer(ref ushort major, ref ushort minor, ref ushort revision)
        {
            return ClientSocket.GetVer(mDeviceId, ref major, ref minor, ref revision);
        }

        /// <summary>
        /// The native side writes the address, subnet, timeout and port into the caller's
        /// variables; address and subnet come back as unsigned integers.
        /// </summary>
        public int GetCommProp(ref uint ipaddr, ref uint subnet, ref Int32 timeout, ref Int32 port)
        {
            return ClientSocket.GetCommProp(mDeviceId, ref ipaddr, ref subnet, ref timeout, ref port);
        }

        public int SetCommProp(uint ipaddr, uint subnet, Int32 timeout, Int32 port)
        {
            return ClientSocket.SetCommProp(mDeviceId, ipaddr, subnet, timeout, port);
        }

        /// <summary>
        /// Gets the string associated with Vallerix.Cmm.Socket error codes
        /// </summary>
        /// If the device is not open, no device specific error strings will be returned and
        /// the function will fall-back to the errors produced when .Net errors are caught.
        /// Also, no port number will be returned.
        /// 
        /// Currently if the error is a .Net error, you cannot pass a device id. There is no base
        /// implementation of GetErrorString within Vallerix.Cmm.Socket.
        /// 
        /// <param name="errorCode">The negative 16-bit error code to convert</param>
        /// <param name="data">The byte[] array containing the corresponding error message</param>
        /// <returns>The number or characters returned (positive number), or a negative error code</returns>
        public int ErrToString(int errorCode, out byte[] data)
        {
            int numChars = 0;
            // Messages are read into a 200-byte scratch array, and only the count the native side
            // returns is copied out.
            byte[] buffer = new byte[200];

            // A negative handle covers both a client that was never opened and the reset done on
            // Open's failure path. In either case the handle-free native lookup is used.
            if (mDeviceId < 0)
            {
                // Look up the error for the .NET socket errors
                numChars = ClientSocket.ErrToString(errorCode, ref buffer);
                
            }
            else
            {
                // Look up the Vallerix.Cmm.Socket errors, otherwise reroute to .NET socket errors
                numChars = ClientSocket.GetErrorString(mDeviceId, errorCode, ref buffer);
            }

            data = null;

            // A count of zero or less means there is no text and data stays null; Open tests for
            // exactly that.
            if (numChars > 0)
            {
                data = new byte[numChars];
                Array.Copy(buffer, data, numChars);
            }

            return numChars;
        }

        /// <summary>
        /// Asks for up to 1000 probe points in one call. The native count decides how many are
        /// copied into pps, which is null when the count is zero or negative.
        /// </summary>
        public int GetProbePoints(out Vallerix.Cmm.Driver.Interface.v400.tProbePoint[] pps)
        {
            int length;
            int maxBufSize = 1000;
            Vallerix.Cmm.Driver.Interface.v400.tProbePoint[] points = new Vallerix.Cmm.Driver.Interface.v400.tProbePoint[maxBufSize];
            length = ClientSocket.GetProbePoints(mDeviceId, ref points);

            pps = null;

            if (length > 0)
            {
                pps = new Vallerix.Cmm.Driver.Interface.v400.tProbePoint[length];
                Array.Copy(points, pps, length);
            }

            // Traces the copied points, or null when none were returned.
            Trace.TraceData(this.GetType().FullName, Client.version, TraceEventType.Verbose,
                Client.baseId + 5, pps);

            return length;
        }

        /// <summary>
        /// The array is marshalled in both directions, so the native side may update its entries.
        /// The trace records the array as it is after the call.
        /// </summary>
        public int SendMoves(ref Vallerix.Cmm.Driver.Interface.v400.tMovePoint[] mps)
        {
            int res = ClientSocket.SendMoves(mDeviceId, ref mps);

            Trace.TraceData(this.GetType().FullName, Client.version, TraceEventType.Verbose,
                Client.baseId + 6, mps);

            return res;
        }

        /// <summary>
        /// samples holds at most maxlength values, while maxBufSize sets how many raw 4-byte words
        /// are requested. The two are independent: maxlength 100 with maxBufSize 1000 requests up
        /// to 4000 bytes but keeps only the first 100 decoded values. A maxlength of 0 returns -249
        /// and samples stays null.
        /// </summary>
        public int GetGatheredData(out double[] samples, int maxlength, int maxBufSize)
        {
            int length;
            double[] gatheredData = new double[maxlength];

            length = ClientSocket.GetGatheredData(mDeviceId, ref gatheredData, maxBufSize);

            samples = null;

            if (length > 0)
            {
                samples = new double[length];
                Array.Copy(gatheredData, samples, length);
            }

            Trace.TraceData(this.GetType().FullName, Client.version, TraceEventType.Verbose,
                Client.baseId + 7, samples);

            return length;
        }

        /// <summary>
        /// The lock methods each forward one integer (pin, code or feature value) with the handle
        /// and return the native status unchanged.
        /// </summary>
        public int LockSetPin(int pin)
        {
            return ClientSocket.LockSetPin(mDeviceId, pin);
        }

        public int LockUsePin(int pin)
        {
            return ClientSocket.LockUsePin(mDeviceId, pin);
        }

        public int LockLock(int puk)
        {
            return ClientSocket.LockLock(mDeviceId, puk);
        }

        public int LockUnlock(int puk)
        {
            return ClientSocket.LockUnlock(mDeviceId, puk);
        }

        public int LockStatus()
        {
            return ClientSocket.LockStatus(mDeviceId);
        }

        public int LockGetFeatures()
        {
            return ClientSocket.LockGetFeatures(mDeviceId);
        }

        public int LockSetFeatures(int fea)
        {
            return ClientSocket.LockSetFeatures(mDeviceId, fea);
        }

        /// <summary>
        /// config and data may be null; ClientSocket works out the lengths sent with them.
        /// </summary>
        public int CAASetConfig(byte[] config, byte[] data)
        {
            return ClientSocket.CAASetConfig(mDeviceId, config, data);
        }

        public int CAAStatus()
        {
            return ClientSocket.CAAStatus(mDeviceId);
        }

        public int CAASetToolOffset(double[] to_in)
        {
            return ClientSocket.CAASetToolOffset(mDeviceId, to_in);
        }

        /// <summary>
        /// The caller's array is handed to the native side as it is and no array is created here,
        /// so it has to be allocated before the call.
        /// </summary>
        public int CAAGetToolOffset(ref double[] to_out)
        {
            return ClientSocket.CAAGetToolOffset(mDeviceId, ref to_out);
        }

        public int CAASetTemperature(double[] t_in)
        {
            return ClientSocket.CAASetTemperature(mDeviceId, t_in);
        }

        public int CAAGetTemperature(ref double[] t_out)
        {
            return ClientSocket.CAAGetTemperature(mDeviceId, ref t_out);
        }

        public int CAAFixTemperature(bool val)
        {
            return ClientSocket.CAAFixTemperature(mDeviceId, val);
        }

        /// <summary>
        /// pt_in is only sent, while pt_out and rot_out are filled in place in arrays the caller
        /// supplies.
        /// </summary>
        public int CAACompensate(double[] pt_in, ref double[] pt_out, ref double[] rot_out)
        {
            return ClientSocket.CAACompensate(mDeviceId, pt_in, ref pt_out, ref rot_out);
        }

        public int CAADeCompensate(double[] pt_in, ref double[] pt_out, ref double[] rot_out)
        {
            return ClientSocket.CAADeCompensate(mDeviceId, pt_in, ref pt_out, ref rot_out);
        }

        public int CAASetXpanCoeffs(double[] xp_in)
        {
            return ClientSocket.CAASetXpanCoeffs(mDeviceId, xp_in);
        }

        public int CAAGetXpanCoeffs(ref double[] xp_out)
        {
            return ClientSocket.CAAGetXpanCoeffs(mDeviceId, ref xp_out);
        }

        public int CAASetConfigEnable(int[] config_in)
        {
            return ClientSocket.CAASetConfigEnable(mDeviceId, config_in);
        }

        public int CAAGetConfigEnable(ref int[] config_out)
        {
            return ClientSocket.CAAGetConfigEnable(mDeviceId, ref config_out);
        }

        public int SetServiceProtection(int cfg)
        {
            return ClientSocket.SetServiceProtection(mDeviceId, cfg);
        }

        public int GetServiceProtection(ref int cfg)
        {
            return ClientSocket.GetServiceProtection(mDeviceId, ref cfg);
        }

        /// <summary>
        /// Raw handle, -1 when not open.
        /// </summary>
        public int DeviceId
        {
            get { return mDeviceId; }
        }

        /// <summary>Gets the connected status</summary>
        /// True while a device handle is open.
        public bool IsConnected
        {
            get
            {
                // Only -1 counts as not connected; Open stores any non-negative handle, including
                // 0.
                if (mDeviceId != -1)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
        }

        ~Client()
        {
        }
    }


    /// <summary>
    /// Static bridge from the client classes to the native library. Each public method takes the
    /// handle explicitly, converts managed arguments where needed (array lengths, bool to int,
    /// strings to null-terminated ASCII) and returns the native status. It holds no per-connection
    /// state.
    /// </summary>
    internal class ClientSocket
    {
        private static string source = Assembly.GetExecutingAssembly().GetName().Name;
        private static string version = Assembly.GetExecutingAssembly().GetName().Version.ToString();
        private static int baseId = 5000;

        /// <summary>
        /// Opens a socket connection to a UDP I/O device and returns the UDP socket 
        /// descriptor. This function will attempt repeatedly for the specified time 
        /// until the connection succeeds or fails.
        /// </summary>
        /// <param name="ip">String containing the IP address to connect to</param>
        /// <param name="port">Port number to connect to on said IP address</param>
        /// <param name="htimeout">Timeout in milliseconds to stall for if established connection
        /// does not respond</param>
        /// <param name="ptimeout">Timeout in milliseconds to stall for if existing connection
        /// becomes detached, after which the error PMACSOCKET_TIMEOUT is returned.</param>
        /// <returns>Socket descriptor, - positive number, to use as a handle for future
        /// communications</returns>
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacSockOpen(string ip, int port, int htimeout, int ptimeout);

        /// <summary>
        /// Closes an open client socket.
        /// </summary>
        /// <param name="ud">Client socket descriptor</param>
        /// <returns>Any error code or 0 for success</returns>
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacSockClose(int ud);

        /// <summary>
        /// Send a command buffer and retrieve the response. The buffer is preambled and postambled
        /// with the valid Ethernet I/O device information automatically.
        /// </summary>
        /// <param name="ud">A valid client socket descriptor</param>
        /// <param name="outstr">The output command buffer to write to the BE buffer located on the motion control (without preamble or postamble information)</param>
        /// <param name="response">The raw response from the motion control - with any error codes</param>
        /// <param name="maxchar">The size in bytes of the response character array to read from the buffer</param>
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacSockGetResponse(int ud, byte[] outstr, [In, Out] byte[] response, int maxchar);
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacSockFlush(int ud);
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacSockWriteBuffer(int ud, byte[] outstr);
        /// <summary>
        /// The ref parameters are marshalled as pointers, so the native side writes the three
        /// numbers straight into the caller's variables.
        /// </summary>
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacSockGetVer(int ud, ref ushort major, ref ushort minor, ref ushort revision);
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacSockGetCommProp(int ud, ref uint ipaddr, ref uint subnet, ref Int32 timeout, ref Int32 port);
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacSockSetCommProp(int ud, uint ipaddr, uint subnet, int timeout, int port);
        /// <summary>
        /// [In, Out] marks the buffer as written by the native side, and the written contents are
        /// visible to the caller after the call returns.
        /// </summary>
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacSockErrToString(int errcode, [In, Out] byte[] errstr);
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacSockGetErrorString(int ud, int errcode, [In, Out] byte[] errstr);
        /// <summary>
        /// The native side receives the array and its element count. The wrappers treat a positive
        /// return as the number of entries filled.
        /// </summary>
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacSockGetProbePoints(int ud, [In, Out] Vallerix.Cmm.Driver.Interface.v400.tProbePoint[] pps, Int32 length);
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacSockSendMoves(int ud, [In, Out] Vallerix.Cmm.Driver.Interface.v400.tMovePoint[] mps, Int32 length);
        /// <summary>
        /// Gathered data comes back as raw bytes, not doubles; GetGatheredData below decodes them.
        /// </summary>
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacSockGetGatheredData(int ud, [In, Out] byte[] response, int maxchar);
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacSockSetPin(int ud, int pin);
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacSockUsePin(int ud, int pin);
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacSockLock(int ud, int puk);
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacSockUnlock(int ud, int puk);
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacSockLockStatus(int ud);
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacSockGetFeatures(int ud);
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacSockSetFeatures(int ud, int key);
        /// <summary>
        /// Each byte array is sent with an explicit length, which is why the wrapper computes the
        /// lengths itself.
        /// </summary>
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacSockCAASetConfig(int ud, byte[] config, int configlen, byte[] data, int datalen);
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacSockCAAStatus(int ud);
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacSockCAASetTemp(int ud, double[] t_in);
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacSockCAAGetTemp(int ud, [In, Out] double[] t_out);
        /// <summary>
        /// Takes an integer flag, which CAAFixTemperature fills with 1 or 0.
        /// </summary>
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacSockCAAFixTemp(int ud, int val);
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacSockCAASetToolOffset(int ud, double[] to_in);
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacSockCAAGetToolOffset(int ud, [In, Out] double[] to_out);
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacSockCAACompensate(int ud, double[] pt_in, [In, Out] double[] pt_out, [In, Out] double[] rot_out);
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacSockCAADeCompensate(int ud, double[] pt_in, [In, Out] double[] pt_out, [In, Out] double[] rot_out);
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacSockCAASetXpanCoeffs(int ud, double[] xp_in);
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacSockCAAGetXpanCoeffs(int ud, [In, Out] double[] xp_out);
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacSockCAASetConfigEnable(int ud, int[] config_in);
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacSockCAAGetConfigEnable(int ud, [In, Out] int[] config_out);

        // UMAC UDP
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacUDPOpen(int port, int htimeout);
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacUDPGetComms(int ud, [In, Out] byte[] s);
        /// <summary>
        /// Addresses are passed as byte arrays, which SetCommPropUdp builds as null-terminated
        /// ASCII text.
        /// </summary>
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacUDPSetComm(int ud, byte[] ipaddr, byte[] subnet, byte[] macaddr, int port);
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacUDPClose(int ud);

        // Service Protection
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacSockSetServiceProtection(int ud, int cfg);
        [DllImport("Vallerix.Cmm.Socket.dll")]
        private static extern Int32 UmacSockGetServiceProtection(int ud, ref Int32 cfg);

        public static int Open(string ip, int port, int htimeout, int ptimeout)
        {
            return UmacSockOpen(ip, port, htimeout, ptimeout);
        }

        public static int Close(int ud)
        {
            return UmacSockClose(ud);
        }

        public static int GetResponse(int ud, byte[] outstr, ref byte[] response)
        {
            // asking for a zero length array fails with an error.
            
            if (response.Length <= 0)
            {
                // -249 is also what GetProbePoints and SendMoves return for empty arrays and what
                // GetGatheredData returns for empty or malformed input, so callers see one value
                // for all these checks.
                return -249;
            }

            // The buffer's whole length is offered as the maximum reply size; for Client that is
            // 16,777,216 bytes.
            return UmacSockGetResponse(ud, outstr, response, response.Length);
        }

        public static int Flush(int ud)
        {
            return UmacSockFlush(ud);
        }

        public static int WriteBuffer(int ud, byte[] outstr)
        {
            return UmacSockWriteBuffer(ud, outstr);
        }

        public static int GetVer(int ud, ref ushort major, ref ushort minor, ref ushort revision)
        {
            return UmacSockGetVer(ud, ref major, ref minor, ref revision);
        }

        public static int GetCommProp(int ud, ref uint ipaddr, ref uint subnet, ref Int32 timeout, ref Int32 port)
        {
            return UmacSockGetCommProp(ud, ref ipaddr, ref subnet, ref timeout, ref port);
        }

        public static int SetCommProp(int ud, uint ipaddr, uint subnet, int timeout, int port)
        {
            return UmacSockSetCommProp(ud, ipaddr, subnet, timeout, port);
        }

        public static int ErrToString(int errcode, ref byte[] errstr)
        {
            return UmacSockErrToString(errcode, errstr);
        }

        public static int GetErrorString(int ud, int errcode, ref byte[] errstr)
        {
            return UmacSockGetErrorString(ud, errcode, errstr);
        }

        public static int GetProbePoints(int ud, ref Vallerix.Cmm.Driver.Interface.v400.tProbePoint[] pps)
        {
            // see comment for GetResponse above.
            if (pps.Length <= 0)
            {
                return -249;
            }

            // The array length tells the native side how many points it may write; Client offers
            // 1000.
            int res = UmacSockGetProbePoints(ud, pps, pps.Length);

            return res;
        }

        public static int SendMoves(int ud, ref Vallerix.Cmm.Driver.Interface.v400.tMovePoint[] mps)
        {
            if (mps.Length <= 0)
            {
                return -249;
            }

            // The whole array is sent, and its length tells the native side how many move points
            // follow.
            return UmacSockSendMoves(ud, mps, mps.Length);
        }

        /// <summary>
        /// Reads one gathered-data reply and decodes it into smps, returning the number of values
        /// decoded or a negative code. The layout read here is a 4-byte signal count, a 4-byte
        /// block length, one 4-byte code per signal, then repeated blocks with one value per
        /// signal, all read with BitConverter in the machine's byte order.
        /// </summary>
        public static int GetGatheredData(int ud, ref double[] smps, int maxBufSize)
        {
            if (smps.Length <= 0)
            {
                return -249;
            }
            
            int res = 0;                                // number of raw data bytes returned
            int maxchar = maxBufSize * 4;               // maximum size of the buffer reached if all points are 1 dword

            byte[] response = new byte[maxchar];        // Big enough for all data types 

            res = UmacSockGetGatheredData(ud, response, response.Length);

            // A reported size larger than the buffer is cut to the buffer length, so later reads
            // stay inside the array.
            if (res > response.Length)
            {
                res = response.Length;
            }

            // Zero or negative native results skip decoding and are returned as they are.
            if (res > 0)
            {
                // Eight bytes are the two header integers, so a shorter reply cannot be decoded.
                if (res < 8)
                {
                    return -249;
                }

                // read the header for the gathered block
                int offset = 0;
                int nsignals = BitConverter.ToInt32(response, offset);
                offset += 4;

                int blocklength = BitConverter.ToInt32(response, offset);
                offset += 4;

                // nsignals must fit as 4-byte codes in the bytes after the header, and blocklength
                // must be positive because it divides the data size below. For example, res 40
                // allows up to (40 - 8) / 4 = 8 signals.
                if (nsignals < 0 || nsignals > (res - offset) / 4 || blocklength <= 0)
                {
                    return -249;
                }

                int[] signalcodes = new int[nsignals];

                for (int i = 0; i < nsignals; i++)
                {
                    signalcodes[i] = BitConverter.ToInt32(response, offset);
                    offset += 4;
                }

                // blocklength only sets how many blocks are walked; the offset itself moves by
                // each signal's own size. Example: res 40 with two signals and blocklength 8 puts
                // the data at offset 16, giving (40 - 16) / 8 = 3 blocks and up to 6 samples.
                int nblocks = (res - offset) / blocklength;
                int ns = 0;

                for (int k = 0; k < nblocks; k++)
                {
                    for (int i = 0; i < nsignals; i++)
                    {
                        double val = 0;

                        // Code 5 values take 8 bytes and every other code takes 4, so the bounds
                        // check matches what the case below reads.
                        int size = (signalcodes[i] == 5) ? 8 : 4;
                        // If the next value would run past the received bytes, the samples decoded
                        // so far are returned instead of reading out of range.
                        if (offset > res - size)
                        {
                            return ns;
                        }

                        switch (signalcodes[i])
                        {
                            // Codes 0 and 2 are read as unsigned 32-bit, 1 and 3 as signed 32-bit,
                            // 4 as a 32-bit float and 5 as a 64-bit double, each widened to
                            // double.
                            case 0:
                            case 2:
                                val = BitConverter.ToUInt32(response, offset);
                                offset += 4;
                                break;
                            case 1:
                            case 3:
                                val = BitConverter.ToInt32(response, offset);
                                offset += 4;
                                break;
                            case 4:
                                val = BitConverter.ToSingle(response, offset);
                                offset += 4;
                                break;
                            case 5:
                                val = BitConverter.ToDouble(response, offset);
                                offset += 8;
                                break;
                            // Any other code describes a bit field inside one 32-bit word. The
                            // three low bits all set mark it as signed, bits 6 to 10 give the
                            // field width as 32 minus their value, and bits 11 to 15 give the
                            // position of its lowest bit.
                            default:
                                Int32 code;

                                code = signalcodes[i];

                                bool sign;

                                // '\x07' & '\x000f' is 7, so this tests whether the three low bits
                                // of the code are all 1.
                                sign = (((code & ('\x07' & '\x000f')) == '\x07' ? 1 : 0) != 0);     // is it a sign bit
                                code >>= 6;                             // rip out the mask
                                int highbit;

                                highbit = (0x20 - (code & 0x1F));
                                code >>= 5;                             // rip out the high bit
                                int lowbit;

                                lowbit = (code & 0x1F);
                                UInt32 res_uint;
                                res_uint = (UInt32)BitConverter.ToInt32(response, offset);
                                UInt32 mask;
                                // Builds a mask of highbit one-bits shifted up by lowbit. Example:
                                // width 12 and lowbit 4 give 0xFFF << 4 = 0xFFF0. After masking
                                // and shifting right by 4, the field's 12 bits sit at the bottom
                                // of res_uint.
                                mask = BitConverter.ToUInt32(BitConverter.GetBytes((int)(System.Math.Pow(2, highbit) - 1) << lowbit), 0);
                                res_uint &= mask;
                                res_uint >>= lowbit;                       // move to position and cast for << operations

                                // Signed fields wider than one bit are sign-extended by shifting
                                // the field to the top of an int and back down arithmetically;
                                // with width 12, a field of 0xFFF becomes -1. Unsigned or one-bit
                                // fields keep the raw value, and a zero field leaves val at 0.
                                if ((highbit > 1) && sign != false)
                                {
                                    Int32 sval;

                                    sval = Convert.ToInt32(res_uint);
                                    sval <<= 32 - highbit;
                                    sval >>= 32 - highbit;
                                    val = sval;
                                }
                                else if (res_uint != 0)
                                {
                                    val = res_uint;
                                }

                                // A bit-field value always takes exactly one 4-byte word.
                                offset += 4;

                                break;
                        }

                        // smps is filled in order, signal by signal across the blocks, and
                        // decoding stops as soon as it is full, so a short array cuts the data off
                        // rather than overflowing.
                        smps[ns] = val;
                        ns++;

                        if (ns >= smps.Length)
                        {
                            return ns;
                        }
                    }
                }

                // On success the return is the number of samples, not the byte count from the
                // native call.
                res = ns;
            }

            return res;
        }

        // Locks
        public static int LockSetPin(int ud, int pin)
        {
            return UmacSockSetPin(ud, pin);
        }

        public static int LockUsePin(int ud, int pin)
        {
            return UmacSockUsePin(ud, pin);
        }

        public static int LockLock(int ud, int puk)
        {
            return UmacSockLock(ud, puk);
        }

        public static int LockUnlock(int ud, int puk)
        {
            return UmacSockUnlock(ud, puk);
        }

        public static int LockStatus(int ud)
        {
            return UmacSockLockStatus(ud);
        }

        public static int LockGetFeatures(int ud)
        {
            return UmacSockGetFeatures(ud);
        }

        public static int LockSetFeatures(int ud, int key)
        {
            return UmacSockSetFeatures(ud, key);
        }

        // CAA
        public static int CAASetConfig(int ud, byte[] config, byte[] data)
        {
            // A null array is sent with length 0 instead of reading Length on null.
            Int32 configlen = 0;
            Int32 datalen = 0;
            if (config != null)
                configlen = config.Length;
            if (data != null)
                datalen = data.Length;
            return UmacSockCAASetConfig(ud, config, configlen, data, datalen);
        }

        public static int CAAStatus(int ud)
        {
            return UmacSockCAAStatus(ud);
        }

        public static int CAASetTemperature(int ud, double[] t_in)
        {
            return UmacSockCAASetTemp(ud, t_in);
        }

        public static int CAAGetTemperature(int ud, ref double[] t_out)
        {
            return UmacSockCAAGetTemp(ud, t_out);
        }

        public static int CAAFixTemperature(int ud, bool val)
        {
            // The native flag is an int, so true is sent as 1 and false as 0.
            return UmacSockCAAFixTemp(ud, val == true ? 1 : 0);
        }

        public static int CAASetToolOffset(int ud, double[] to_in)
        {
            return UmacSockCAASetToolOffset(ud, to_in);
        }

        public static int CAAGetToolOffset(int ud, ref double[] to_out)
        {
            return UmacSockCAAGetToolOffset(ud, to_out);
        }

        public static int CAACompensate(int ud, double[] pt_in, ref double[] pt_out, ref double[] rot_out)
        {
            return UmacSockCAACompensate(ud, pt_in, pt_out, rot_out);
        }

        public static int CAADeCompensate(int ud, double[] pt_in, ref double[] pt_out, ref double[] rot_out)
        {
            return UmacSockCAADeCompensate(ud, pt_in, pt_out, rot_out);
        }

        public static int CAASetXpanCoeffs(int ud, double[] xp_in)
        {
            return UmacSockCAASetXpanCoeffs(ud, xp_in);
        }

        public static int CAAGetXpanCoeffs(int ud, ref double[] xp_out)
        {
            return UmacSockCAAGetXpanCoeffs(ud, xp_out);
        }

        public static int CAASetConfigEnable(int ud, int[] config_in)
        {
            return UmacSockCAASetConfigEnable(ud, config_in);
        }

        public static int CAAGetConfigEnable(int ud, ref int[] config_out)
        {
            return UmacSockCAAGetConfigEnable(ud, config_out);
        }

        // UMAC udp

        public static int OpenUdp(int port, int htimeout) {
            // Returns the UDP handle or a negative code, in the same way as the socket open above.
            return UmacUDPOpen(port, htimeout);
        }

        public static int GetCommPropUdp(int ud, ref byte[] s) {
            return UmacUDPGetComms(ud, s);
        }

        public static int SetCommPropUdp(int ud, string ipaddr, 
                                     string subnet, string macaddr, int port)
        {
            // Each string gets a trailing '\0' before ASCII encoding so the native side receives
            // null-terminated text. Characters outside ASCII are encoded as '?'.
            byte[] i_addr = Encoding.ASCII.GetBytes(ipaddr + '\0');
            byte[] s_net = Encoding.ASCII.GetBytes(subnet + '\0');
            byte[] m_addr = Encoding.ASCII.GetBytes(macaddr + '\0');

            return UmacUDPSetComm(ud, i_addr, s_net, m_addr, port);
        }

        public static int CloseUdp(int ud) {
            return UmacUDPClose(ud);
        }

        public static int SetServiceProtection(int ud, int cfg)
        {
            return UmacSockSetServiceProtection(ud, cfg);
        }

        public static int GetServiceProtection(int ud, ref int cfg)
        {
            return UmacSockGetServiceProtection(ud, ref cfg);
        }

    }




    /// <summary>
    /// Counterpart of Client for the UDP channel. It keeps its own handle, uses trace ids in the
    /// 100 range above baseId, and reads or writes the address, subnet, MAC and port values named
    /// by its parameters.
    /// </summary>
    public class ClientUdp
    {
        private static string source = Assembly.GetExecutingAssembly().GetName().Name;
        private static string version = Assembly.GetExecutingAssembly().GetName().Version.ToString();
        private static int baseId = 5000;

        /// <summary>
        /// Same -1 sentinel as Client.
        /// </summary>
        private int mDeviceId = -1;
        /// <summary>
        /// 2^24-byte buffer passed to the native comm-property read. GetCommProp decodes only the
        /// returned byte count from it.
        /// </summary>
        private byte[] data_buffer = new byte[16777216];

        public ClientUdp()
        {

        }

        /// <summary>
        /// Same flow as Client.Open: a non-negative result is stored as the handle, and a negative
        /// one is traced with its text and returned.
        /// </summary>
        public int Open(int port, int htimeout)
        {
            int res = ClientSocket.OpenUdp(port, htimeout);

            if (res >= 0)
            {
                mDeviceId = res;

                Trace.TraceEvent(this.GetType().FullName, ClientUdp.version, TraceEventType.Verbose,
                    ClientUdp.baseId + 107, "Open ClientSocket UDP device (" + mDeviceId + "): " + port +
                    ", " + htimeout);
            }
            else
            {
                byte[] message;
                string strErr;

                // Reset before ErrToString for the same reason as in Client.Open, so the lookup
                // takes the handle-free path.
                mDeviceId = -1;
                ErrToString(res, out message);
                strErr = (message != null) ? Encoding.ASCII.GetString(message) : string.Empty;

                Trace.TraceEvent(this.GetType().FullName, ClientUdp.version, TraceEventType.Error,
                    ClientUdp.baseId + 101, "Open ClientSocket UDP error: " + res + " " + strErr);
            }

            return res;
        }

        public int Close()
        {
            int res = 0;

            if (mDeviceId != -1)
            {
                // Uses the UDP close entry point, not the socket close used by Client.
                res = ClientSocket.CloseUdp(mDeviceId);

                Trace.TraceEvent(this.GetType().FullName, ClientUdp.version, TraceEventType.Verbose,
                    ClientUdp.baseId + 108, "Close ClientSocket UDP device (" + mDeviceId + ")");

                mDeviceId = -1;
            }

            return res;
        }

        /// <summary>
        /// Same lookup as Client.ErrToString, using this instance's handle.
        /// </summary>
        public int ErrToString(int errorCode, out byte[] data)
        {
            int numChars = 0;
            byte[] buffer = new byte[200];

            if (mDeviceId < 0)
            {
                // Look up the error for the .NET socket errors
                numChars = ClientSocket.ErrToString(errorCode, ref buffer);
                
            }
            else
            {
                // Look up the Vallerix.Cmm.Socket errors, otherwise reroute to .NET socket errors
                numChars = ClientSocket.GetErrorString(mDeviceId, errorCode, ref buffer);
            }

            data = null;

            if (numChars > 0)
            {
                data = new byte[numChars];
                Array.Copy(buffer, data, numChars);
            }

            return numChars;
        }

        public int GetCommProp(ref string s)
        {
            // The native side writes into the shared 16 MB buffer, which is overwritten on each
            // call.
            int res = ClientSocket.GetCommPropUdp(mDeviceId, ref data_buffer);

            if (res > 0) {
                // Only the first res bytes are turned into text. Because s is ref, its previous
                // value is replaced here, or with null below when the native call returns zero or
                // a negative code.
                s = Encoding.ASCII.GetString(data_buffer, 0, res);
            } else {
                s = null;
            }

            Trace.TraceData(this.GetType().FullName, ClientUdp.version, TraceEventType.Verbose,
                ClientUdp.baseId + 103, s);

            return res;
        }

        public int SetCommProp(string ipaddr, string subnet, string macaddr, int port)
        {
            // ClientSocket turns the strings into null-terminated ASCII.
            return ClientSocket.SetCommPropUdp(mDeviceId, ipaddr, subnet, macaddr, port);
        }

        public int DeviceId
        {
            get { return mDeviceId; }
        }

        /// <summary>Gets the connected status</summary>
        /// True while a device handle is open.
        public bool IsConnected
        {
            get
            {
                if (mDeviceId != -1)
                {
                    return true;
                }
                else
                {
                    return false;
                }
            }
        }

        ~ClientUdp()
        {
            // If the object is collected while a handle is still open, the finalizer closes it
            // through the UDP close call. After an explicit Close the handle is -1 and nothing is
            // done.
            if (mDeviceId != -1)
            {
                ClientSocket.CloseUdp(mDeviceId);
            }
        }
    }
}
