using System;
using System.ComponentModel;
using System.IO;
using System.IO.Ports;
using System.Runtime.InteropServices;
using System.Threading;
using Microsoft.Win32.SafeHandles;

namespace Meltazo.Net.SerialPort
{
    /// <summary>
    /// Opening the port, its line settings and timeouts, and the overlapped reads and writes.
    /// </summary>
    public sealed partial class SerialStream
    {
        private const uint GENERIC_READ = 0x80000000;
        private const uint GENERIC_WRITE = 0x40000000;
        private const uint OPEN_EXISTING = 3;
        private const uint FILE_FLAG_OVERLAPPED = 0x40000000;
        private const int ERROR_IO_PENDING = 997;
        // EV_RXCHAR | EV_RXFLAG | EV_CTS | EV_DSR | EV_RLSD | EV_BREAK | EV_ERR | EV_RING
        private const uint AllEvents = 0x1FB;
        private const uint EV_ERR = 0x80;

        /// <summary>
        /// Opens the port with the settings made so far and starts the comm event loop.
        /// </summary>
        unsafe public void Open()
        {
            if (IsOpen)
                throw new InvalidOperationException("Port is already open.");

            SafeFileHandle handle = NativeMethods.CreateFile(@"\\.\" + m_portName, GENERIC_READ | GENERIC_WRITE, 0, IntPtr.Zero, OPEN_EXISTING, FILE_FLAG_OVERLAPPED, IntPtr.Zero);
            if (handle.IsInvalid)
                ThrowIOException();

            bool opened = false;
            try
            {
                if (!ThreadPool.BindHandle(handle))
                    throw new IOException("BindHandle for the thread pool failed on this handle.");

                m_hSerialPort = handle;
                SetBufferSizes(m_readBufferSize, m_writeBufferSize);
                UpdateCommState();
                SetTimeouts(m_readTimeout, m_writeTimeout);
                if (NativeMethods.SetCommMask(InternalHandle, AllEvents) == 0)
                    ThrowIOException();

                if (IOCallback == null)
                    IOCallback = AsyncIOCallback;
                WaitForCommEventCallback = WaitCommIOCallback;
                ErrorCallback = OnErrorCallback;
                m_eventLoopTerminator = new ManualResetEvent(false);
                m_eventLoopTerminated = new ManualResetEvent(false);
                WaitForCommEvent();
                opened = true;
            }
            finally
            {
                if (!opened)
                {
                    m_hSerialPort = null;
                    handle.Close();
                }
            }
        }

        /// <summary>
        /// Sends the line settings (rate, bits, parity, stop bits, handshake) to an open port.
        /// </summary>
        unsafe private void UpdateCommState()
        {
            if (!IsOpen)
                return;

            _DCB dcb = new _DCB();
            dcb.DCBlength = (uint)sizeof(_DCB);
            dcb.BaudRate = (uint)m_baudRate;
            dcb.Bits = 0x1;                  // fBinary
            dcb.XonChar = 17;
            dcb.XoffChar = 19;
            dcb.XonLim = (ushort)(m_readBufferSize / 4);
            dcb.XoffLim = (ushort)(m_readBufferSize / 4);
            SetDataBits(&dcb, m_dataBits);
            SetParity(&dcb, m_parity, m_parityReplace);
            SetStopBits(&dcb, m_stopBits);
            SetDtrEnable(&dcb, m_dtrEnable);
            SetDiscardNull(&dcb, m_discardNull);
            SetHandshake(&dcb, m_handshake);
            SetCommState(&dcb);
        }

        /// <summary>
        /// -1 waits without end; otherwise the total timeout in milliseconds. A read returns
        /// what has arrived as soon as anything has.
        /// </summary>
        unsafe private void SetTimeouts(int readTimeout, int writeTimeout)
        {
            var timeouts = new COMMTIMEOUTS();
            if (readTimeout == -1)
            {
                timeouts.ReadIntervalTimeout = 0xFFFFFFFF;
                timeouts.ReadTotalTimeoutMultiplier = 0xFFFFFFFF;
                timeouts.ReadTotalTimeoutConstant = 0xFFFFFFFE;
            }
            else if (readTimeout == 0)
            {
                timeouts.ReadIntervalTimeout = 0xFFFFFFFF;
            }
            else
            {
                timeouts.ReadIntervalTimeout = 0xFFFFFFFF;
                timeouts.ReadTotalTimeoutMultiplier = 0xFFFFFFFF;
                timeouts.ReadTotalTimeoutConstant = (uint)readTimeout;
            }

            timeouts.WriteTotalTimeoutConstant = writeTimeout == -1 ? 0 : (uint)writeTimeout;
            if (NativeMethods.SetCommTimeouts(InternalHandle, &timeouts) == 0)
                ThrowIOException();
        }

        unsafe private int GetCommModemStatus()
        {
            uint status;
            if (NativeMethods.GetCommModemStatus(InternalHandle, &status) == 0)
                ThrowIOException();
            return (int)status;
        }

        /// <summary>
        /// Reports the line errors behind an EV_ERR event.
        /// </summary>
        unsafe private void RaiseCommEvents(uint events)
        {
            if ((events & EV_ERR) == 0)
                return;

            uint errors;
            if (NativeMethods.ClearCommError(InternalHandle, &errors, IntPtr.Zero) != 0 && errors != 0)
                RaiseErrorEvents(errors);
        }

        unsafe private IAsyncResult BeginReadCore(byte[] buffer, int offset, int count, AsyncCallback callback, object state)
        {
            return BeginCore(false, buffer, offset, count, callback, state);
        }

        unsafe private IAsyncResult BeginWriteCore(byte[] buffer, int offset, int count, AsyncCallback callback, object state)
        {
            return BeginCore(true, buffer, offset, count, callback, state);
        }

        unsafe private IAsyncResult BeginCore(bool isWrite, byte[] buffer, int offset, int count, AsyncCallback callback, object state)
        {
            var result = new SerialStreamAsyncResult(isWrite, callback, state);
            NativeOverlapped* overlapped = new Overlapped(0, 0, IntPtr.Zero, result).Pack(IOCallback, buffer);
            int ok;
            fixed (byte* p = buffer)
            {
                ok = isWrite
                    ? NativeMethods.WriteFile(InternalHandle, p + offset, count, IntPtr.Zero, overlapped)
                    : NativeMethods.ReadFile(InternalHandle, p + offset, count, IntPtr.Zero, overlapped);
            }

            if (ok == 0)
            {
                int error = Marshal.GetLastWin32Error();
                if (error != ERROR_IO_PENDING)
                {
                    Overlapped.Free(overlapped);
                    ThrowIOException(error);
                }
            }

            return result;
        }

        private static void ThrowIOException(int errorCode)
        {
            throw new IOException(new Win32Exception(errorCode).Message, unchecked((int)0x80070000 | errorCode));
        }
    }

    [StructLayout(LayoutKind.Sequential)]
    internal struct COMMTIMEOUTS
    {
        public uint ReadIntervalTimeout;
        public uint ReadTotalTimeoutMultiplier;
        public uint ReadTotalTimeoutConstant;
        public uint WriteTotalTimeoutMultiplier;
        public uint WriteTotalTimeoutConstant;
    }

    internal static unsafe partial class NativeMethods
    {
        [DllImport("kernel32.dll", SetLastError = true, CharSet = CharSet.Unicode)]
        internal static extern SafeFileHandle CreateFile(string lpFileName, uint dwDesiredAccess, uint dwShareMode, IntPtr lpSecurityAttributes, uint dwCreationDisposition, uint dwFlagsAndAttributes, IntPtr hTemplateFile);

        [DllImport("kernel32.dll", SetLastError = true)]
        internal static extern int SetCommTimeouts(void* hFile, COMMTIMEOUTS* lpCommTimeouts);

        [DllImport("kernel32.dll", SetLastError = true)]
        internal static extern int GetCommModemStatus(void* hFile, uint* lpModemStat);

        [DllImport("kernel32.dll", SetLastError = true)]
        internal static extern int ClearCommError(void* hFile, uint* lpErrors, IntPtr lpStat);

        [DllImport("kernel32.dll", SetLastError = true)]
        internal static extern int ReadFile(void* hFile, byte* lpBuffer, int nNumberOfBytesToRead, IntPtr lpNumberOfBytesRead, NativeOverlapped* lpOverlapped);

        [DllImport("kernel32.dll", SetLastError = true)]
        internal static extern int WriteFile(void* hFile, byte* lpBuffer, int nNumberOfBytesToWrite, IntPtr lpNumberOfBytesWritten, NativeOverlapped* lpOverlapped);
    }

    /// <summary>
    /// One overlapped read or write of a SerialStream; AsyncIOCallback completes it.
    /// </summary>
    internal sealed class SerialStreamAsyncResult : IAsyncResult
    {
        private readonly AsyncCallback m_callback;
        private readonly ManualResetEvent m_done = new ManualResetEvent(false);
        private uint m_errorCode;

        public SerialStreamAsyncResult(bool isWrite, AsyncCallback callback, object state)
        {
            IsWrite = isWrite;
            m_callback = callback;
            AsyncState = state;
        }

        public bool IsWrite { get; private set; }

        public int NumberOfBytesTransferred { get; private set; }

        public object AsyncState { get; private set; }

        public WaitHandle AsyncWaitHandle
        {
            get { return m_done; }
        }

        public bool CompletedSynchronously
        {
            get { return false; }
        }

        public bool IsCompleted { get; private set; }

        public void IOCompleted(uint errorCode, uint numBytes)
        {
            m_errorCode = errorCode;
            NumberOfBytesTransferred = (int)numBytes;
            IsCompleted = true;
            m_done.Set();
            if (m_callback != null)
                m_callback(this);
        }

        /// <summary>
        /// Waits for the transfer; a failed transfer throws its Win32 error as IOException.
        /// </summary>
        public void WaitForCompletion()
        {
            m_done.WaitOne();
            m_done.Close();
            if (m_errorCode != 0)
                throw new IOException(new Win32Exception((int)m_errorCode).Message, unchecked((int)0x80070000 | (int)m_errorCode));
        }
    }
}
