/*
 * Declares the native entry points as P/Invoke imports and exposes each one through a public
 * static wrapper. Client and ClientUdp call these wrappers with their stored handle. Most wrappers
 * forward their arguments unchanged. Several that take arrays derive the native length argument
 * from the array's Length, so callers size the array instead of passing a count. GetResponse,
 * GetDPRAMQueue and PutDPRAMQueue return -249, the negated PMAC_HOST_ARGUMENT value, for an empty
 * array without calling native code. The UDP group works on its own handle obtained from OpenUdp
 * and released with CloseUdp.
 */
using System.Runtime.InteropServices;

namespace Vallerix.Pmac.Client
{
    /// <summary>
    /// The values here are positive, grouped as 221-231, 235-237 and 241-252. The wrappers below
    /// negate PMAC_HOST_ARGUMENT and return it as -249, which fits the negative-means-failure check
    /// in Client.Open.
    /// </summary>
    public enum ErrorCodes : int
    {
        PMAC_ERR_UNSPECIFIC         = 221,
        PMAC_ERR_TIMEOUT            = 222,
        PMAC_ERR_DISCARD            = 223,
        PMAC_ERR_ARGUMENT           = 224,
        PMAC_ERR_REJECT             = 225,
        PMAC_ERR_NOACKCHAR          = 226,
        PMAC_ERR_BUFFOVER           = 227,
        PMAC_ERR_SERVERBUSY         = 228,
        PMAC_ERR_EVENTCOUNT         = 229,
        PMAC_ERR_OUTOFMEM           = 230,
        PMAC_ERR_READ_DATA_ERR      = 231,
        CAN_ERR_ARGUMENT            = 235,
        CAN_ERR_DEV_BUSY            = 236,
        CAN_ERR_DEV_FATAL           = 237,
        PMAC_HOST_CONN_ERROR        = 241,
        PMAC_HOST_BUFFOVER          = 242,
        PMAC_HOST_TIMEOUT           = 243,
        PMAC_HOST_MISMATCH          = 244,
        PMAC_HOST_READ_ERR          = 245,
        PMAC_HOST_WRITE_ERR         = 246,
        PMAC_HOST_READ_DATA_ERR     = 247,
        PMAC_HOST_WRITE_DATA_ERR    = 248,
        PMAC_HOST_ARGUMENT          = 249,
        PMAC_HOST_UNKNOWN_CLASS     = 250,
        PMAC_HOST_INTERNAL          = 251,
        PMAC_HOST_CONN_NOT_FOUND    = 252
    }
    
    /// <summary>
    /// Callback signature handed to RegisterEventProc. Its int return goes back to the native
    /// caller, and data is declared [In, Out].
    /// </summary>
    public delegate int PMACEVENTPROC(int ud,
                                      int eventId,
                                      int eventType,
                                      [In, Out] byte[] data,
                                      int d1,
                                      int d2,
                                      int d3);

    /// <summary>
    /// With no access modifier this class is internal, so it is not visible outside its assembly.
    /// Client and ClientUdp reach the native calls through it.
    /// </summary>
    class ClientSocket
    {
        /* declare all imported native methods */
        #region DllImports

        [DllImport("umac32.dll")]
        private static extern int UmacSockOpen(string ip, int port, int htimeout, int ptimeout);

        [DllImport("umac32.dll")]
        private static extern int UmacSockClose(int ud);

        /// <summary>
        /// maxchar receives the capacity of response, which the GetResponse wrapper sets to
        /// response.Length.
        /// </summary>
        [DllImport("umac32.dll")]
        private static extern int UmacSockGetResponse(int ud,
                                                      byte[] outstr,
                                                      [In, Out] byte[] response,
                                                      int maxchar);
        
        [DllImport("umac32.dll")]
        private static extern int UmacSockFlush(int ud);

        [DllImport("umac32.dll")]
        private static extern int UmacSockWriteBuffer(int ud, byte[] outstr);

        /// <summary>
        /// Unlike UmacSockWriteBuffer, this import takes an explicit byte count, which
        /// WritePVTBuffer sets to outstr.Length.
        /// </summary>
        [DllImport("umac32.dll")]
        private static extern int UmacSockWritePVTBuffer(int ud, byte[] outstr, int length);

        /// <summary>
        /// [In, Out] copies the array contents to native code and back again, which is how GetMem
        /// returns the bytes it read.
        /// </summary>
        [DllImport("umac32.dll")]
        private static extern int UmacSockGetMem(int ud,
                                                  [In, Out] byte[] data,
                                                  int offset,
                                                  int length);
        
        [DllImport("umac32.dll")]
        private static extern int UmacSockGetMemWithSema(int ud,
                                                         [In, Out] byte[] data,
                                                         int offset,
                                                         int length);
                
        /// <summary>
        /// length is set by SetMem to data.Length, so the whole array is written.
        /// </summary>
        [DllImport("umac32.dll")]
        private static extern int UmacSockSetMem(int ud, byte[] data, int offset, int length);
        
        [DllImport("umac32.dll")]
        private static extern int UmacSockSetBits(int ud,
                                                  uint mask,
                                                  int offset,
                                                  int length,
                                                  uint par);

        /// <summary>
        /// The three version parts come back through ref parameters, not the return value.
        /// </summary>
        [DllImport("umac32.dll")]
        private static extern int UmacSockGetVer(int ud,
                                                 ref ushort major,
                                                 ref ushort minor,
                                                 ref ushort revision);
        
        /// <summary>
        /// Values come back through the ref parameters. The int return is a status, as with the
        /// other imports.
        /// </summary>
        [DllImport("umac32.dll")]
        private static extern int UmacSockGetCommProp(int ud,
                                                      ref uint ipaddr,
                                                      ref uint subnet,
                                                      ref int timeout);
        
        [DllImport("umac32.dll")]
        private static extern int UmacSockSetCommProp(int ud,
                                                      uint ipaddr,
                                                      uint subnet,
                                                      int timeout);
        
        [DllImport("umac32.dll")]
        private static extern int UmacSockReset(int ud);
        
        /// <summary>
        /// Client and ClientUdp treat the returned int as the number of message bytes written into
        /// errstr.
        /// </summary>
        [DllImport("umac32.dll")]
        private static extern int UmacSockErrToString(int errcode, [In, Out] byte[] errstr);
        
        /// <summary>
        /// length is the capacity of data counted in ints, not bytes, since the wrapper passes
        /// data.Length.
        /// </summary>
        [DllImport("umac32.dll")]
        private static extern int UmacSockGetDPRAMQueue(int ud,
                                                        [In, Out] int[] data,
                                                        int length);

        [DllImport("umac32.dll")]
        private static extern int UmacSockPutDPRAMQueue(int ud,
                                                        [In, Out] int[] data,
                                                        int length);

        /// <summary>
        /// Takes no handle argument, unlike the event install imports.
        /// </summary>
        [DllImport("umac32.dll")]
        private static extern int UmacSockRegisterEventProc(PMACEVENTPROC evproc);
                                               
        /// <summary>
        /// eventid is ref, so the native call can write an id back into the caller's variable.
        /// </summary>
        [DllImport("umac32.dll")]
        private static extern int UmacSockInstallMailBoxEvent(int ud,
                                                              ref int eventid,
                                                              int checkoffset,
                                                              int offsetsend,
                                                              int lensend);

        [DllImport("umac32.dll")]
        private static extern int UmacSockInstallCANEvent(int ud,
                                                          ref int eventid,
                                                          int checkoffset,
                                                          int canid);

        [DllImport("umac32.dll")]
        private static extern int UmacSockInstallUnSolEvent(int ud);
        
        [DllImport("umac32.dll")]
        private static extern int UmacSockUnInstallUnSolEvent(int ud);
        
        [DllImport("umac32.dll")]
        private static extern int UmacSockStartEvent(int ud, int eventid);
        
        [DllImport("umac32.dll")]
        private static extern int UmacSockStopEvent(int ud, int eventid);
        
        [DllImport("umac32.dll")]
        private static extern int UmacSockUninstallEvent(int ud, int eventid);

        /// <summary>
        /// The UDP imports work on the handle returned by UmacUDPOpen. Their string parameters use
        /// the default DllImport marshaling, which is ANSI.
        /// </summary>
        [DllImport("umac32.dll")]
        private static extern int UmacUDPOpen(int port, int htimeout);

        [DllImport("umac32.dll")]
        private static extern int UmacUDPGetComms(int ud, [In, Out] byte[] s);

        [DllImport("umac32.dll")]
        private static extern int UmacUDPSetComm(int ud, string ipaddr, string subnet, string macaddr);
                                                 

        [DllImport("umac32.dll")]
        private static extern int UmacUDPSetCommMAC(int ud, string macaddr, string macaddrnew);

        [DllImport("umac32.dll")]
        private static extern int UmacUDPClose(int ud);
        #endregion

        /// <summary>
        /// Client.Open treats a result of zero or more as a handle and anything negative as an
        /// error code.
        /// </summary>
        public static int Open(string ip, int port, int htimeout, int ptimeout)
        {
            return UmacSockOpen(ip, port, htimeout, ptimeout);
        }

        public static int Close(int ud)
        {
            return UmacSockClose(ud);
        }

        /// <summary>
        /// An empty buffer gives -249 without a native call. Otherwise maxchar is response.Length,
        /// which is 16777216 for Client's buffer. The array is filled in place, and the reference
        /// itself is not reassigned.
        /// </summary>
        public static int GetResponse(int ud, byte[] outstr, ref byte[] response)
        {
            if (response.Length <= 0)
                return -(int)ErrorCodes.PMAC_HOST_ARGUMENT;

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

        /// <summary>
        /// Passes outstr.Length as the byte count, so the whole array is sent.
        /// </summary>
        public static int WritePVTBuffer(int ud, byte[] outstr)
        {
            return UmacSockWritePVTBuffer(ud, outstr, outstr.Length);
        }

        /// <summary>
        /// Reads data.Length bytes from offset into data in place; for example, new byte[64] reads
        /// 64 bytes.
        /// </summary>
        public static int GetMem(int ud, ref byte[] data, int offset)
        {
            return UmacSockGetMem(ud, data, offset, data.Length);
        }

        /// <summary>
        /// Same argument handling as GetMem, but it calls UmacSockGetMemWithSema instead.
        /// </summary>
        public static int GetMemWithSema(int ud, ref byte[] data, int offset)
        {
            return UmacSockGetMemWithSema(ud, data, offset, data.Length);
        }
                
        /// <summary>
        /// Writes data.Length bytes from data, starting at offset.
        /// </summary>
        public static int SetMem(int ud, byte[] data, int offset)
        {
            return UmacSockSetMem(ud, data, offset, data.Length);
        }
        
        /// <summary>
        /// mask, offset, length and par are forwarded unchanged; no array is involved here.
        /// </summary>
        public static int SetBits(int ud, uint mask, int offset, int length, uint par)
        {
            return UmacSockSetBits(ud, mask, offset, length, par);
        }

        public static int GetVer(int ud, ref ushort major, ref ushort minor, ref ushort revision)
        {
            return UmacSockGetVer(ud, ref major, ref minor, ref revision);
        }
        
        public static int GetCommProp(int ud, ref uint ipaddr, ref uint subnet, ref int timeout)
        {
            return UmacSockGetCommProp(ud, ref ipaddr, ref subnet, ref timeout);
        }

        public static int SetCommProp(int ud, uint ipaddr, uint subnet, int timeout)
        {
            return UmacSockSetCommProp(ud, ipaddr, subnet, timeout);
        }

        public static int Reset(int ud)
        {
            return UmacSockReset(ud);
        }
        
        /// <summary>
        /// Client and ClientUdp pass a 200-byte array here and copy out the number of bytes
        /// returned.
        /// </summary>
        public static int ErrToString(int errcode, ref byte[] errstr)
        {
            return UmacSockErrToString(errcode, errstr);
        }
        
        /// <summary>
        /// Rejects an empty array with -249. Otherwise it asks for up to data.Length ints, which is
        /// 4000 from Client.GetDPRAMQueue.
        /// </summary>
        public static int GetDPRAMQueue(int ud, ref int[] data)
        {
            if(data.Length <= 0)
                return -(int)ErrorCodes.PMAC_HOST_ARGUMENT;

            return UmacSockGetDPRAMQueue(ud, data, data.Length);
        }

        /// <summary>
        /// Same empty-array check. data.Length is the number of ints sent, and the [In, Out] import
        /// copies the array back afterwards.
        /// </summary>
        public static int PutDPRAMQueue(int ud, ref int[] data)
        {
            if (data.Length <= 0)
                return -(int)ErrorCodes.PMAC_HOST_ARGUMENT;

            return UmacSockPutDPRAMQueue(ud, data, data.Length);
        }

        /// <summary>
        /// The delegate is marshaled to native code as a function pointer.
        /// </summary>
        public static int RegisterEventProc(PMACEVENTPROC evproc)
        {
            return UmacSockRegisterEventProc(evproc);
        }

        public static int InstallMailBoxEvent(int ud,
                                              ref int eventid,
                                              int checkoffset,
                                              int offsetsend,
                                              int lensend)
        {
            // eventid stays by ref across both layers, so an id written by native code reaches
            // Client's caller.
            return UmacSockInstallMailBoxEvent(ud,
                                               ref eventid,
                                               checkoffset,
                                               offsetsend,
                                               lensend);
        }

        public static int InstallCANEvent(int ud, ref int eventid, int checkoffset, int canid)
        {
            return UmacSockInstallCANEvent(ud,
                                           ref eventid,
                                           checkoffset,
                                           canid);
        }

        public static int InstallUnSolEvent(int ud)
        {
            return UmacSockInstallUnSolEvent(ud);
        }

        public static int UnInstallUnSolEvent(int ud)
        {
            return UmacSockUnInstallUnSolEvent(ud);
        }
        
        /// <summary>
        /// StartEvent, StopEvent and UninstallEvent each forward the device handle and an event id
        /// unchanged.
        /// </summary>
        public static int StartEvent(int ud, int eventid)
        {
            return UmacSockStartEvent(ud, eventid);
        }

        public static int StopEvent(int ud, int eventid)
        {
            return UmacSockStopEvent(ud, eventid);
        }

        public static int UninstallEvent(int ud, int eventid)
        {
            return UmacSockUninstallEvent(ud, eventid);
        }

        /*******************************************
         * UDP methods perform Ethernet MAC address *
         * programming and SETUP commands.          *
         *******************************************/
#region UDP Methods
        public static int OpenUdp(int port, int htimeout)
        {
            // Returns the UDP handle used by the other UDP wrappers, or a negative code that
            // ClientUdp.Open logs.
            return UmacUDPOpen(port, htimeout);
        }

        public static int GetCommPropUdp(int ud, ref byte[] s)
        {
            // s is filled in place through its [In, Out] import, with no length passed.
            return UmacUDPGetComms(ud, s);
        }

        public static int SetCommPropUdp(int ud, string ipaddr, string subnet, string macaddr)
        {
            // ipaddr, subnet and macaddr reach native code as ANSI strings.
            return UmacUDPSetComm(ud, ipaddr, subnet, macaddr);
        }

        public static int SetCommMacUdp(int ud, string macaddr, string macaddrnew)
        {
            return UmacUDPSetCommMAC(ud, macaddr, macaddrnew);
        }

        /// <summary>
        /// Handles from OpenUdp are released here rather than through Close.
        /// </summary>
        public static int CloseUdp(int ud)
        {
            return UmacUDPClose(ud);
        }
#endregion
    }
}
