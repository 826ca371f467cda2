/*
 * Declares the native structures, constants and entry points that the Bluetooth classes use to
 * query the Winsock Bluetooth name space, find radios and answer pairing requests. It also turns
 * one lookup answer into a device description. A lookup follows the Winsock order:
 * WSALookupServiceBegin with a WSAQUERYSET restriction opens a handle, LookupNext is called on it
 * until it returns null, and WSALookupServiceEnd closes it.
 */
using System;
using System.Runtime.InteropServices;

/// <summary>The native GUID layout that the Winsock Bluetooth queries read.</summary>
[StructLayout(LayoutKind.Sequential)]
internal struct _GUID
{
    /// <summary>
    /// The sequential fields of 4 + 2 + 2 + 8 bytes make up the 16-byte native GUID. Data4 is an
    /// inline fixed buffer rather than an array reference, so WSAQUERYSET can point straight at the
    /// struct.
    /// </summary>
    public uint Data1;
    public ushort Data2;
    public ushort Data3;
    public unsafe fixed byte Data4[8];
}

namespace Meltazo.Net.Bluetooth
{
    /// <summary>
    /// Winsock name-space queries (NS_BTH) and the Bluetooth API calls of the discovery,
    /// authentication and radio classes.
    /// </summary>
    internal static unsafe class Win32Native
    {
        /// <summary>
        /// NS_BTH selects the Bluetooth name space in dwNameSpace. The LUP_ flags are combined into
        /// a lookup's control flags to ask for devices, names and addresses, and to flush the
        /// cache.
        /// </summary>
        internal const int NS_BTH = 16;
        internal const int LUP_CONTAINERS = 0x0002;
        internal const int LUP_RETURN_NAME = 0x0010;
        internal const int LUP_RETURN_ADDR = 0x0100;
        internal const int LUP_FLUSHCACHE = 0x1000;
        /// <summary>
        /// A lookup ends with either of the two no-more codes, and LookupNext treats both as the
        /// end; WSAEFAULT means the result buffer was too small.
        /// </summary>
        internal const int WSAENOMORE = 10102;
        internal const int WSA_E_NO_MORE = 10110;
        internal const int WSAEFAULT = 10014;
        // Offsets in the packed SOCKADDR_BTH: address family, address, service class id, port.
        internal const int SockaddrBthAddress = 2;
        /// <summary>
        /// The packed SOCKADDR_BTH has a 2-byte family, the 8-byte address at offset 2, the 16-byte
        /// service class GUID at 10, and the port at 2 + 8 + 16 = 26.
        /// </summary>
        internal const int SockaddrBthPort = 26;

        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
        internal struct WSAQUERYSET
        {
            /// <summary>
            /// dwSize must hold the struct's size before a query. In results, the pointer fields
            /// point into the caller's buffer and can only be read while that buffer stays pinned.
            /// </summary>
            public int dwSize;
            public IntPtr lpszServiceInstanceName;
            public _GUID* lpServiceClassId;
            public IntPtr lpVersion;
            public IntPtr lpszComment;
            public int dwNameSpace;
            public IntPtr lpNSProviderId;
            public IntPtr lpszContext;
            public int dwNumberOfProtocols;
            public IntPtr lpafpProtocols;
            public IntPtr lpszQueryString;
            public int dwNumberOfCsAddrs;
            public IntPtr lpcsaBuffer;
            public int dwOutputFlags;
            public IntPtr lpBlob;
        }

        [StructLayout(LayoutKind.Sequential)]
        internal struct CSADDR_INFO
        {
            public IntPtr LocalAddr;
            public int LocalAddrLength;
            public IntPtr RemoteAddr;
            public int RemoteAddrLength;
            public int iSocketType;
            public int iProtocol;
        }

        [StructLayout(LayoutKind.Sequential, CharSet = CharSet.Unicode)]
        internal struct BLUETOOTH_DEVICE_INFO
        {
            /// <summary>
            /// dwSize must be set to the struct's size before an API call reads or fills it.
            /// Because of the Unicode CharSet, szName is inlined as 248 UTF-16 characters.
            /// </summary>
            public int dwSize;
            public long Address;
            public uint ulClassofDevice;
            public int fConnected;
            public int fRemembered;
            public int fAuthenticated;
            public SYSTEMTIME stLastSeen;
            public SYSTEMTIME stLastUsed;
            [MarshalAs(UnmanagedType.ByValTStr, SizeConst = 248)]
            public string szName;
        }

        [StructLayout(LayoutKind.Sequential)]
        internal struct SYSTEMTIME
        {
            public short wYear, wMonth, wDayOfWeek, wDay, wHour, wMinute, wSecond, wMilliseconds;
        }

        /// <summary>
        /// A delegate passed to BluetoothRegisterForAuthentication must stay referenced while the
        /// registration lasts, or the collector may free it while native code still calls it.
        /// </summary>
        [UnmanagedFunctionPointer(CallingConvention.StdCall)]
        internal delegate int AuthenticationCallback(IntPtr pvParam, ref BLUETOOTH_DEVICE_INFO pDevice);

        [DllImport("ws2_32.dll", SetLastError = true)]
        internal static extern int WSAStartup(short wVersionRequested, byte* lpWSAData);

        [DllImport("ws2_32.dll", SetLastError = true)]
        internal static extern int WSACleanup();

        [DllImport("ws2_32.dll")]
        internal static extern int WSAGetLastError();

        [DllImport("ws2_32.dll", SetLastError = true, CharSet = CharSet.Unicode, EntryPoint = "WSALookupServiceBeginW")]
        internal static extern int WSALookupServiceBegin(ref WSAQUERYSET lpqsRestrictions, int dwControlFlags, out void* lphLookup);

        [DllImport("ws2_32.dll", SetLastError = true, CharSet = CharSet.Unicode, EntryPoint = "WSALookupServiceNextW")]
        internal static extern int WSALookupServiceNext(void* hLookup, int dwControlFlags, ref int lpdwBufferLength, byte* lpqsResults);

        [DllImport("ws2_32.dll", SetLastError = true)]
        internal static extern int WSALookupServiceEnd(void* hLookup);

        [DllImport("kernel32.dll")]
        internal static extern uint GetLastError();

        [DllImport("kernel32.dll")]
        internal static extern int CloseHandle(IntPtr hObject);

        [DllImport("msvcrt.dll", CallingConvention = CallingConvention.Cdecl)]
        internal static extern void* malloc(UIntPtr size);

        [DllImport("msvcrt.dll", CallingConvention = CallingConvention.Cdecl)]
        internal static extern void free(void* memblock);

        [DllImport("bthprops.cpl", SetLastError = true)]
        internal static extern IntPtr BluetoothFindFirstRadio(ref int pbtfrp, out IntPtr phRadio);

        [DllImport("bthprops.cpl", SetLastError = true)]
        internal static extern int BluetoothFindRadioClose(IntPtr hFind);

        [DllImport("bthprops.cpl", SetLastError = true)]
        internal static extern int BluetoothRegisterForAuthentication(ref BLUETOOTH_DEVICE_INFO pbtdi, out void* phRegHandle, AuthenticationCallback pfnCallback, IntPtr pvParam);

        [DllImport("bthprops.cpl", SetLastError = true)]
        internal static extern int BluetoothUnregisterAuthentication(void* hRegHandle);

        [DllImport("bthprops.cpl", SetLastError = true, CharSet = CharSet.Unicode)]
        internal static extern int BluetoothSendAuthenticationResponse(IntPtr hRadio, ref BLUETOOTH_DEVICE_INFO pbtdi, string pszPasskey);

        /// <summary>
        /// Reads the next answer of a lookup into a device description; null when no answer is
        /// left.
        /// </summary>
        internal static BluetoothDeviceInfo LookupNext(void* hLookup, int flags, Guid serviceClassId)
        {
            // The buffer starts at 4096 bytes. On WSAEFAULT the call writes the size it needs into
            // length, and the loop retries with a buffer that large.
            int length = 4096;
            byte[] buffer = new byte[length];
            while (true)
            {
                fixed (byte* p = buffer)
                {
                    // The results are read only inside the fixed block, because the name and
                    // address pointers in the returned WSAQUERYSET point into this same buffer.
                    if (WSALookupServiceNext(hLookup, flags, ref length, p) == 0)
                    {
                        var results = (WSAQUERYSET*)p;
                        string name = Marshal.PtrToStringUni(results->lpszServiceInstanceName) ?? string.Empty;
                        // Only the first address of the answer is used, and the service class id
                        // is the one passed in, not read back from the SOCKADDR_BTH.
                        var address = (CSADDR_INFO*)results->lpcsaBuffer;
                        long raw = Marshal.ReadInt64(address->RemoteAddr, SockaddrBthAddress);
                        int port = Marshal.ReadInt32(address->RemoteAddr, SockaddrBthPort);
                        return new BluetoothDeviceInfo(name, new BluetoothEndPoint(new BluetoothAddress(raw), serviceClassId, port));
                    }
                }

                // Any error other than the end of the lookup or a too-small buffer is thrown as a
                // SocketException with its Winsock code.
                int error = WSAGetLastError();
                if (error == WSAENOMORE || error == WSA_E_NO_MORE)
                    return null;
                if (error != WSAEFAULT)
                    throw new System.Net.Sockets.SocketException(error);
                buffer = new byte[length];
            }
        }
    }
}
