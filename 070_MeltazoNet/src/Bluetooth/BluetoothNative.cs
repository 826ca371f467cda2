/*
 * Wraps Windows Bluetooth and Winsock native calls to format and parse device addresses, start
 * Winsock, detect a radio, enumerate devices and services, drain an enumeration on the thread
 * pool, and answer PIN requests. Both enumerators treat a lookup handle of -1 as "not started":
 * their first MoveNext initializes the library and begins a lookup, and each call then fetches one
 * result through LookupNext, where null ends the sequence.
 */
namespace Meltazo.Net.Bluetooth
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Globalization;
    using System.Net.Sockets;
    using System.Runtime.InteropServices;
    using System.Threading;

    /// <summary>Answers an authentication request of a device with its PIN, or null to refuse.</summary>
    public delegate string BluetoothAuthenticationCallback(BluetoothAddress address);

    public partial struct BluetoothAddress
    {
        /// <summary>Writes the address as six hex pairs separated by colons, most significant first.</summary>
        public override string ToString()
        {
            // Bytes are written from index 5 down to 0, so the byte at index 5 appears first in
            // the text.
            byte[] b = GetAddressBytes();
            return string.Format(CultureInfo.InvariantCulture, "{0:X2}:{1:X2}:{2:X2}:{3:X2}:{4:X2}:{5:X2}", b[5], b[4], b[3], b[2], b[1], b[0]);
        }

        /// <summary>
        /// Reads 12 hex digits, with or without colons; an invalid text gives null when
        /// <paramref name="tryParse"/> is set, else throws.
        /// </summary>
        private static BluetoothAddress? InternalParse(string value, bool tryParse)
        {
            if (string.IsNullOrEmpty(value))
            {
                if (tryParse)
                    return null;
                throw new ArgumentException(StringResources.Argument_BlankAddress, "value");
            }

            // Every colon is removed wherever it appears, so "00:11:22:33:44:55" and
            // "001122334455" both become the same 12 digits; AllowHexSpecifier rejects a sign or
            // "0x" prefix, and 12 hex digits always fit in a long.
            string digits = value.Replace(":", string.Empty);
            long address;
            if (digits.Length != 12 || !long.TryParse(digits, NumberStyles.AllowHexSpecifier, CultureInfo.InvariantCulture, out address))
            {
                if (tryParse)
                    return null;
                throw new FormatException(StringResources.Argument_BadBluetoothAddress);
            }

            return new BluetoothAddress(address);
        }
    }

    internal sealed partial class BluetoothLibrary
    {
        private unsafe void Initialize()
        {
            // WSAStartup receives version word 0x0202 (Winsock 2.2) and writes its WSADATA reply
            // into this 512-byte stack buffer; m_initialized is set only when it returns 0, and
            // any other value is thrown as the socket error.
            byte* data = stackalloc byte[512];
            int error = Win32Native.WSAStartup(0x0202, data);
            if (error != 0)
                throw new SocketException(error);
            m_initialized = true;
        }
    }

    public static partial class BluetoothDiscovery
    {
        /// <summary>True when the machine has a Bluetooth radio.</summary>
        public static bool IsRadioPresent()
        {
            int parameters = 4;   // BLUETOOTH_FIND_RADIO_PARAMS.dwSize
            IntPtr radio;
            IntPtr find = Win32Native.BluetoothFindFirstRadio(ref parameters, out radio);
            // A zero find handle means no radio was found, so false is returned; otherwise both
            // handles are closed, since only presence matters.
            if (find == IntPtr.Zero)
                return false;
            Win32Native.CloseHandle(radio);
            Win32Native.BluetoothFindRadioClose(find);
            return true;
        }
    }

    internal partial class DiscovererAsyncResult
    {
        /// <summary>
        /// Runs the enumeration on the thread pool, keeps what it finds, then completes the
        /// result and calls the user back.
        /// </summary>
        private void DiscoveryWorker(object state)
        {
            var list = new List<BluetoothDeviceInfo>();
            try
            {
                // A null enumerator yields an empty list; if MoveNext throws, the devices already
                // found are kept and the exception is stored.
                IEnumerator<BluetoothDeviceInfo> enumerator = m_enumerator;
                while (enumerator != null && enumerator.MoveNext())
                    list.Add(enumerator.Current);
            }
            catch (Exception e)
            {
                m_exception = e;
            }

            // The list and completion flag are written before the wait handle is set, so a thread
            // woken by it sees final results; the user callback runs last, on the pool thread.
            m_list = list;
            m_isCompleted = true;
            m_waitHandle.Set();
            if (m_userCallback != null)
                m_userCallback(this);
        }
    }

    public partial class BluetoothAuthenticator
    {
        /// <summary>
        /// Registers for the device's authentication requests, answered with the callback's PIN.
        /// </summary>
        public unsafe void Register()
        {
            // -1 means not registered; any other handle means an earlier call succeeded, so repeat
            // calls do nothing.
            if (m_hRegistrationHandle != (void*)-1)
                return;

            var info = new Win32Native.BLUETOOTH_DEVICE_INFO { dwSize = Marshal.SizeOf(typeof(Win32Native.BLUETOOTH_DEVICE_INFO)), Address = m_address.ToInt64() };
            Win32Native.AuthenticationCallback callback = OnAuthenticationRequest;
            // The GCHandle keeps the delegate alive while native code may call it; if registration
            // fails it is freed before the Win32Exception is thrown.
            m_gchAuthenticationCallback = GCHandle.Alloc(callback);
            void* handle;
            int error = Win32Native.BluetoothRegisterForAuthentication(ref info, out handle, callback, IntPtr.Zero);
            if (error != 0)
            {
                m_gchAuthenticationCallback.Free();
                throw new Win32Exception(error);
            }
            m_hRegistrationHandle = handle;
        }

        private int OnAuthenticationRequest(IntPtr parameter, ref Win32Native.BLUETOOTH_DEVICE_INFO device)
        {
            // A null PIN returns 0 with no response sent; a PIN over 16 characters throws;
            // otherwise 1 is returned only when BluetoothSendAuthenticationResponse returns 0.
            string pin = m_callback(new BluetoothAddress(device.Address));
            if (pin == null)
                return 0;
            if (pin.Length > 16)
                throw new ArgumentException(StringResources.Argument_PassKeyTooLong);
            return Win32Native.BluetoothSendAuthenticationResponse(IntPtr.Zero, ref device, pin) == 0 ? 1 : 0;
        }
    }

    internal sealed partial class BluetoothDeviceEnumerator
    {
        /// <summary>Starts an inquiry on the first call, then gives one device a call.</summary>
        public unsafe bool MoveNext()
        {
            if (m_isDisposed)
                throw new ObjectDisposedException(GetType().Name);

            const int flags = Win32Native.LUP_CONTAINERS | Win32Native.LUP_RETURN_NAME | Win32Native.LUP_RETURN_ADDR;
            // Only the first call begins a lookup; LUP_FLUSHCACHE is added there alone so the
            // inquiry searches afresh instead of returning cached devices, and later calls reuse
            // m_hLookup.
            if (m_hLookup == (void*)-1)
            {
                BluetoothLibrary.EnsureInitialized();
                var query = new Win32Native.WSAQUERYSET { dwSize = sizeof(Win32Native.WSAQUERYSET), dwNameSpace = Win32Native.NS_BTH };
                void* hLookup;
                if (Win32Native.WSALookupServiceBegin(ref query, flags | Win32Native.LUP_FLUSHCACHE, out hLookup) != 0)
                    throw new SocketException(Win32Native.WSAGetLastError());
                m_hLookup = hLookup;
            }

            // Guid.Empty is passed because device enumeration has no service class.
            m_current = Win32Native.LookupNext(m_hLookup, flags, Guid.Empty);
            return m_current != null;
        }
    }

    internal sealed partial class BluetoothServiceEnumerator
    {
        /// <summary>Enumerates the services of class <paramref name="serviceClassId"/> on the device at <paramref name="address"/>.</summary>
        public unsafe BluetoothServiceEnumerator(BluetoothAddress address, Guid serviceClassId)
        {
            m_hLookup = (void*)-1;
            m_address = address;
            // The service class GUID is copied into malloc'd memory so the query can point at it
            // for as long as the enumerator lives.
            m_lpServiceClassId = (_GUID*)Win32Native.malloc((UIntPtr)(uint)sizeof(_GUID));
            *(Guid*)m_lpServiceClassId = serviceClassId;
        }

        public unsafe bool MoveNext()
        {
            if (m_isDisposed)
                throw new ObjectDisposedException(GetType().Name);

            const int flags = Win32Native.LUP_RETURN_NAME | Win32Native.LUP_RETURN_ADDR;
            if (m_hLookup == (void*)-1)
            {
                BluetoothLibrary.EnsureInitialized();
                // The context is the address in parentheses, e.g. "(00:11:22:33:44:55)", held in
                // unmanaged memory that the finally block frees whether the lookup begins or
                // throws.
                IntPtr context = Marshal.StringToHGlobalUni("(" + m_address + ")");
                try
                {
                    var query = new Win32Native.WSAQUERYSET { dwSize = sizeof(Win32Native.WSAQUERYSET), dwNameSpace = Win32Native.NS_BTH, lpServiceClassId = m_lpServiceClassId, lpszContext = context };
                    void* hLookup;
                    if (Win32Native.WSALookupServiceBegin(ref query, flags | Win32Native.LUP_FLUSHCACHE, out hLookup) != 0)
                        throw new SocketException(Win32Native.WSAGetLastError());
                    m_hLookup = hLookup;
                }
                finally
                {
                    Marshal.FreeHGlobal(context);
                }
            }

            // The stored service class is turned back into a Guid for each LookupNext call.
            m_current = Win32Native.LookupNext(m_hLookup, flags, Utility.ConvertToGuid(m_lpServiceClassId));
            return m_current != null;
        }
    }
}
