/*
 * Wraps a Windows serial port handle as a non-seekable Stream. Line settings live in fields, their
 * setters call UpdateCommState, and the static Set* helpers write such settings into a _DCB.
 * Timeouts and queue sizes are sent to the port at once when it is open. Read, ReadByte, Write and
 * WriteByte block on the overlapped Begin*Core/End* pair and turn zero transferred bytes into
 * exceptions. A comm-event loop re-arms WaitCommEvent from its completion callback and reports
 * failures through ErrorOccurred on the thread pool. Dispose stops that loop through two
 * ManualResetEvents before closing the handle.
 */
using System;
using System.IO;
using System.IO.Ports;
using System.Runtime.ExceptionServices;
using System.Runtime.InteropServices;
using System.Security.Permissions;
using System.Threading;
using Microsoft.Win32.SafeHandles;

namespace Meltazo.Net.SerialPort
{
    public sealed partial class SerialStream : Stream
    {
        /// <summary>
        /// Null until the port is opened. IsOpen depends on this handle being non-null, valid and
        /// not closed, and so do InternalHandle and every native call made through it.
        /// </summary>
        private SafeFileHandle m_hSerialPort;
        private String m_portName;
        /// <summary>
        /// One-byte array created on first use and shared by ReadByte and WriteByte.
        /// </summary>
        private byte[] m_tempBuffer;

        private int m_baudRate;
        private int m_dataBits;
        private StopBits m_stopBits;
        private Parity m_parity;
        private byte m_parityReplace;
        private Handshake m_handshake;
        private bool m_dtrEnable;
        private bool m_rtsEnable;
        private bool m_inBreak;
        private bool m_discardNull;

        private int m_readTimeout;
        private int m_writeTimeout;
        private int m_readBufferSize;
        private int m_writeBufferSize;
        /// <summary>
        /// Dispose sets m_eventLoopTerminator to ask the comm-event loop to stop. The loop sets
        /// m_eventLoopTerminated when it stops or fails, and _Finalize waits on that signal.
        /// </summary>
        private ManualResetEvent m_eventLoopTerminator;
        private ManualResetEvent m_eventLoopTerminated;
        /// <summary>
        /// Unmanaged, so its address stays fixed while an overlapped WaitCommEvent writes into it.
        /// It is allocated in the constructor and freed in _Dispose.
        /// </summary>
        unsafe private uint* m_pEventMask;

        static IOCompletionCallback IOCallback;
        IOCompletionCallback WaitForCommEventCallback;
        WaitCallback ErrorCallback;

        /// <summary>
        /// Does not open the port. It allocates and zeroes the event mask first, then rejects
        /// non-NT platforms and port names that are null, empty or do not start with "COM".
        /// SetDefaults runs before m_portName is assigned, so the caller's name replaces the "COM1"
        /// default.
        /// </summary>
        unsafe public SerialStream(String portName)
        {
            m_pEventMask = (uint*)Marshal.AllocHGlobal(sizeof(uint)).ToPointer();
            uint* tmpPtr1 = null;
            tmpPtr1 = m_pEventMask;
            if (m_pEventMask != null)
                *tmpPtr1 = default(uint);
            // completed stays false if any check throws, and the finally then calls Dispose(true).
            // The handle is still null at that point, so _Finalize skips the port teardown and
            // only frees the mask.
            bool completed = false;
            try
            {
                if (Environment.OSVersion.Platform != PlatformID.Win32NT)
                    throw new InvalidOperationException();
                if (portName == null)
                    throw new ArgumentNullException("portName");
                if (portName.Length == 0)
                    throw new ArgumentException("The port name cannot be empty.", "portName");
                // The prefix test is case-sensitive, so "com1" is rejected.
                if (!portName.StartsWith(@"COM"))
                    throw new ArgumentException("Invalid serial port.", "portName");
                SetDefaults();
                m_portName = portName;
                completed = true;
            }
            finally 
            {
                if (!completed) 
                {
                    this.Dispose(true);
                }
            }
        }

        /// <summary>
        /// Order matters here. It first purges with every flag that DiscardInBuffer and
        /// DiscardOutBuffer use. It then sets the terminator and clears the event mask so that a
        /// pending WaitCommEvent returns. It waits up to 1000 ms for the loop to signal, then
        /// closes the handle. If the wait times out, both events stay unclosed but the handle is
        /// still closed.
        /// </summary>
        unsafe private void _Finalize()
        {
            if (IsOpen)
            {
                NativeMethods.PurgeComm(InternalHandle, ((0x8) | (0x4)) | (0x2) | (0x1));
                if (m_eventLoopTerminator.Set())
                {
                    NativeMethods.SetCommMask(InternalHandle, 0);
                    if (m_eventLoopTerminated.WaitOne(1000))
                    {
                        m_eventLoopTerminator.Close();
                        m_eventLoopTerminated.Close();
                    }
                }
                m_hSerialPort.Close();
            }
            // Runs whether or not the port was open, so the mask is freed in both cases.
            _Dispose();
        }

        unsafe private void _Dispose()
        {
            Marshal.FreeHGlobal((IntPtr)m_pEventMask);
            m_pEventMask = null;
        }

        public event EventHandler<SerialErrorOccurredEventArgs> ErrorOccurred;

        public bool IsOpen
        {
            get { return ((m_hSerialPort != null) && !m_hSerialPort.IsInvalid && !m_hSerialPort.IsClosed); }
        }

        override public bool CanRead
        {
            get { return IsOpen; }
        }

        override public bool CanSeek
        {
            get { return false; }
        }

        override public bool CanWrite
        {
            get { return IsOpen; }
        }

        override public bool CanTimeout
        {
            get { return true; }
        }

        override public int ReadTimeout
        {
            get { return m_readTimeout; }
            // When the port is open, the new value goes to SetTimeouts before it is stored, so a
            // throwing SetTimeouts leaves the old value in place. The write timeout is passed
            // through unchanged.
            set
            {
                if ((value < 0) && (value != -1))
                    throw new ArgumentOutOfRangeException("ReadTimeout");
                if (IsOpen)
                    SetTimeouts(value, m_writeTimeout);
                m_readTimeout = value;
            }
        }

        override public int WriteTimeout
        {
            get { return m_writeTimeout; }
            set
            {
                if ((value < 0) && (value != -1))
                    throw new ArgumentOutOfRangeException("WriteTimeout");
                if (IsOpen)
                    SetTimeouts(m_readTimeout, value);
                m_writeTimeout = value;
            }
        }

        /// <summary>
        /// Zero and negative values throw. Like the timeouts, the value is applied before it is
        /// stored, and SetupComm always receives both sizes. For example, setting 8192 on an open
        /// port with the defaults sends 8192 and 2048.
        /// </summary>
        public int ReadBufferSize
        {
            get { return m_readBufferSize; }
            set
            {
                if (value <= 0)
                {
                    String message = "Positive number is required.";
                    throw new ArgumentOutOfRangeException("ReadBufferSize", message);
                }
                if (IsOpen)
                    SetBufferSizes(value, m_writeBufferSize);
                m_readBufferSize = value;
            }
        }

        public int WriteBufferSize
        {
            get { return m_writeBufferSize; }
            set
            {
                if (value <= 0)
                {
                    String message = "Positive number is required.";
                    throw new ArgumentOutOfRangeException("WriteBufferSize", message);
                }
                if (IsOpen)
                    SetBufferSizes(m_readBufferSize, value);
                m_writeBufferSize = value;
            }
        }

        public int BaudRate
        {
            get { return m_baudRate; }
            // The field is assigned before UpdateCommState runs, so it keeps the new value even if
            // that call throws.
            set { m_baudRate = value; UpdateCommState(); }
        }

        /// <summary>
        /// Going through InternalHandle makes a closed port throw. m_inBreak changes only after the
        /// native call succeeds; while it is true, Write, WriteByte and BeginWrite refuse to run.
        /// </summary>
        unsafe public bool BreakState
        {
            get { return m_inBreak; }
            set
            {
                if (value)
                {
                    if (NativeMethods.SetCommBreak(InternalHandle) == 0)
                        ThrowIOException();
                }
                else
                {
                    if (NativeMethods.ClearCommBreak(InternalHandle) == 0)
                        ThrowIOException();
                }
                m_inBreak = value;
            }
        }

        /// <summary>
        /// Tests bit 7 of the value from GetCommModemStatus. CtsHolding and DsrHolding test bits 4
        /// and 5 the same way, and each property makes a fresh call.
        /// </summary>
        public bool CDHolding
        {
            get { return ((GetCommModemStatus() >> 7) & 1) != 0; }
        }

        public bool CtsHolding
        {
            get { return ((GetCommModemStatus() >> 4) & 1) != 0; }
        }

        public bool DsrHolding
        {
            get { return ((GetCommModemStatus() >> 5) & 1) != 0; }
        }

        public bool DtrEnable
        {
            get { return m_dtrEnable; }
        }

        public int DataBits
        {
            get { return m_dataBits; }
            set { m_dataBits = value; UpdateCommState(); }
        }

        public bool DiscardNull
        {
            get { return m_discardNull; }
        }

        public Handshake Handshake
        {
            get { return m_handshake; }
            set { m_handshake = value; UpdateCommState(); }
        }

        public Parity Parity
        {
            get { return m_parity; }
            set { m_parity = value; UpdateCommState(); }
        }

        public byte ParityReplace
        {
            get { return m_parityReplace; }
        }

        /// <summary>
        /// Throws when the handshake is either RTS-based mode and otherwise returns the stored
        /// flag. SetHandshake likewise copies m_rtsEnable into the DCB only in the None and XOnXOff
        /// modes.
        /// </summary>
        public bool RtsEnable
        {
            get 
            {
                if ((m_handshake == Handshake.RequestToSend) 
                    || (m_handshake == Handshake.RequestToSendXOnXOff))
                    throw new InvalidOperationException("Can't set rts with handshaking set.");
                return m_rtsEnable; 
            }
        }

        public StopBits StopBits
        {
            get { return m_stopBits; }
            set { m_stopBits = value; UpdateCommState(); }
        }

        /// <summary>
        /// A zero return from FlushFileBuffers becomes an IOException built from the last Win32
        /// error.
        /// </summary>
        unsafe public override void Flush()
        {
            if (!IsOpen)
                throw new InvalidOperationException("Port is not open.");
            if (NativeMethods.FlushFileBuffers(InternalHandle) == 0)
                ThrowIOException();
        }

        /// <summary>
        /// Length, Position, Seek and SetLength all throw, matching CanSeek returning false.
        /// </summary>
        public override long Length
        {
            get { throw new NotSupportedException("Not supported as stream is unseekable."); }
        }

        public override long Position
        {
            get { throw new NotSupportedException("Not supported as stream is unseekable."); }
            set { throw new NotSupportedException("Not supported as stream is unseekable."); }
        }

        sealed public override long Seek(long offset, SeekOrigin origin)
        {
            throw new NotSupportedException("Not supported as stream is unseekable.");
        }

        public sealed override void SetLength(long value)
        {
            throw new NotSupportedException("Not supported as stream is unseekable.");
        }

        public string PortName
        {
            get { return m_portName; }
        }

        public SafeFileHandle SafeFileHandle
        {
            [SecurityPermission(SecurityAction.LinkDemand, Flags = SecurityPermissionFlag.UnmanagedCode)]
            get { return m_hSerialPort; }
        }

        /// <summary>
        /// Checks run in this order: break state, null buffer, negative offset or count, closed
        /// port. A zero count returns before the range check, so the offset is then not compared
        /// with buffer.Length. Otherwise the method starts an overlapped write and blocks in
        /// EndWrite.
        /// </summary>
        public override void Write(byte[] buffer, int offset, int count)
        {
            if (m_inBreak)
                throw new InvalidOperationException("In break state.");
            if (buffer == null)
                throw new ArgumentNullException("buffer");
            if (offset < 0)
            {
                String message = "Non-negative number is required.";
                throw new ArgumentOutOfRangeException("offset", message);
            }
            if (count < 0)
            {
                String message = "Non-negative number is required.";
                throw new ArgumentOutOfRangeException("count", message);
            }
            if (!IsOpen)
                throw new InvalidOperationException("Port is not open.");
            if (count == 0)
                return;
            // Example: a 10-byte buffer with offset 8 allows a count of at most 2, and a count of
            // 3 throws.
            if ((buffer.Length - offset) < count)
                throw new ArgumentException("Invalid offset length.");
            SerialStreamAsyncResult result;
            result = (SerialStreamAsyncResult)BeginWriteCore(buffer, offset, count, null, null);
            EndWrite(result);
            // Zero bytes transferred after completion is reported as an expired write timeout.
            if (result.NumberOfBytesTransferred == 0)
                throw new TimeoutException();
        }

        override public void WriteByte(byte value)
        {
            if (m_inBreak)
                throw new InvalidOperationException("In break state.");
            if (!IsOpen)
                throw new InvalidOperationException("Port is not open.");
            if (m_tempBuffer == null)
                m_tempBuffer = new byte[1];
            m_tempBuffer[0] = value;
            SerialStreamAsyncResult result;
            result = (SerialStreamAsyncResult)BeginWriteCore(m_tempBuffer, 0, 1, null, null);
            EndWrite(result);
            if (result.NumberOfBytesTransferred == 0)
                throw new TimeoutException();
        }

        public sealed override IAsyncResult BeginWrite(byte[] buffer, int offset, int count, AsyncCallback callback, Object state)
        {
            if (m_inBreak)
                throw new InvalidOperationException("In break state.");
            if (buffer == null)
                throw new ArgumentNullException("buffer");
            if (offset < 0)
            {
                String message = "Non-negative number is required.";
                throw new ArgumentOutOfRangeException("offset", message);
            }
            if (count < 0)
            {
                String message = "Non-negative number is required.";
                throw new ArgumentOutOfRangeException("count", message);
            }
            // Unlike Write, a zero count still goes on to BeginWriteCore, and the range check runs
            // before the open check.
            if ((buffer.Length - offset) < count)
                throw new ArgumentException("Invalid offset length.");
            if (!IsOpen)
                throw new InvalidOperationException("Port is not open.");
            return BeginWriteCore(buffer, offset, count, callback, state);
        }

        /// <summary>
        /// Rejects results from BeginRead, whose IsWrite is false, and blocks until the write
        /// completes. It does not check the byte count itself; a timeout is reported only by Write
        /// and WriteByte.
        /// </summary>
        public sealed override void EndWrite(IAsyncResult asyncResult)
        {
            if (asyncResult == null)
                throw new ArgumentNullException("asyncResult");
            SerialStreamAsyncResult ar = asyncResult as SerialStreamAsyncResult;
            if ((ar == null) || (!ar.IsWrite))
            {
                throw new ArgumentException("Wrong AsyncResult");
            }
            else
            {
                ar.WaitForCompletion();
            }
        }

        /// <summary>
        /// EndRead already throws IOException for zero bytes when ReadTimeout is -1. The
        /// TimeoutException here therefore covers only a finite timeout that expired with nothing
        /// read.
        /// </summary>
        override public int Read(byte[] buffer, int offset, int count)
        {
            if (buffer == null)
                throw new ArgumentNullException("buffer");
            if (offset < 0)
            {
                String message = "Non-negative number is required.";
                throw new ArgumentOutOfRangeException("offset", message);
            }
            if (count < 0)
            {
                String message = "Non-negative number is required.";
                throw new ArgumentOutOfRangeException("count", message);
            }
            if ((buffer.Length - offset) < count)
                throw new ArgumentException("Invalid offset length.");
            if (!IsOpen)
                throw new InvalidOperationException("Port is not open.");
            int n;
            IAsyncResult ar = this.BeginReadCore(buffer, offset, count, null, null);
            n = this.EndRead(ar);
            if (n == 0)
                throw new TimeoutException();
            return n;
        }

        override public int ReadByte()
        {
            if (!IsOpen)
                throw new InvalidOperationException("Port is not open.");
            if (m_tempBuffer == null)
                m_tempBuffer = new byte[1];
            IAsyncResult ar = this.BeginReadCore(m_tempBuffer, 0, 1, null, null);
            int len = this.EndRead(ar);
            if (len == 0)
                throw new TimeoutException();
            // The result is always 0 to 255 and never -1, because reading zero bytes throws
            // instead.
            return m_tempBuffer[0];
        }

        public sealed override IAsyncResult BeginRead(byte[] buffer, int offset, int count, AsyncCallback callback, Object state)
        {
            if (buffer == null)
                throw new ArgumentNullException("buffer");
            if (offset < 0)
            {
                String message = "Non-negative number is required.";
                throw new ArgumentOutOfRangeException("offset", message);
            }
            if (count < 0)
            {
                String message = "Non-negative number is required.";
                throw new ArgumentOutOfRangeException("count", message);
            }
            if ((buffer.Length - offset) < count)
                throw new ArgumentException("Invalid offset length.");
            if (!IsOpen)
                throw new InvalidOperationException("Port is not open.");
            return BeginReadCore(buffer, offset, count, callback, state);
        }

        public sealed override int EndRead(IAsyncResult asyncResult)
        {
            if (asyncResult == null)
                throw new ArgumentNullException("asyncResult");
            SerialStreamAsyncResult ar = asyncResult as SerialStreamAsyncResult;
            if ((ar == null) || (ar.IsWrite))
                throw new ArgumentException("Wrong AsyncResult");
            else
            {
                ar.WaitForCompletion();
                // Zero bytes with ReadTimeout -1 means the wait ended with no data and no timeout,
                // so it is reported as IOException. With a finite timeout, 0 is returned for the
                // caller to treat as a timeout.
                if ((ar.NumberOfBytesTransferred == 0) && (ReadTimeout == -1))
                    ThrowIOException();
                return ar.NumberOfBytesTransferred;
            }
        }

        unsafe public void DiscardInBuffer()
        {
            if (!IsOpen)
                throw new InvalidOperationException("Port is not open.");
            // Uses only the input-side pair 0x8 | 0x2. DiscardOutBuffer uses 0x4 | 0x1, and
            // _Finalize passes all four together.
            if (NativeMethods.PurgeComm(InternalHandle, ((0x8) | (0x2))) == 0)
                ThrowIOException();
        }

        unsafe public void DiscardOutBuffer()
        {
            if (!IsOpen)
                throw new InvalidOperationException("Port is not open.");
            if (NativeMethods.PurgeComm(InternalHandle, ((0x4) | (0x1))) == 0)
                ThrowIOException();
        }

        /// <summary>
        /// Arms one overlapped WaitCommEvent, and WaitCommIOCallback re-arms it by calling this
        /// method again. The mask is reset to 0 just before the call so an old value is not read as
        /// new events. ERROR_IO_PENDING is the normal asynchronous case and leaves the overlapped
        /// for the callback to free. Any other failure frees it here, marks the loop terminated and
        /// queues error value 0x8, which SerialErrorOccurredEventArgs reports as IsFramingError.
        /// </summary>
        unsafe private void WaitForCommEvent()
        {
            NativeOverlapped* pOverlapped;
            pOverlapped = new Overlapped(0, 0, IntPtr.Zero, null).Pack(
                WaitForCommEventCallback, *m_pEventMask);
            *m_pEventMask = 0;
            if (NativeMethods.WaitCommEvent(InternalHandle, m_pEventMask, pOverlapped) == 0)
            {
                int error = Marshal.GetLastWin32Error();
                if (error != 0x3E5 /*ERROR_IO_PENDING*/)
                {
                    Overlapped.Free(pOverlapped);
                    if (!m_eventLoopTerminated.Set())
                        ThrowIOException(error);
                    RaiseErrorEvents(unchecked((uint)(0x8)));
                }
            }
        }

        /// <summary>
        /// The event field is copied to a local before the null test, so a handler removed on
        /// another thread in between is not called as null. state is cast with as, so any other
        /// object gives handlers a null argument.
        /// </summary>
        private void OnErrorCallback(object state) 
        {
            EventHandler<SerialErrorOccurredEventArgs> handler = ErrorOccurred;
            if (handler != null)
                handler(this, state as SerialErrorOccurredEventArgs);
        }

        /// <summary>
        /// Reads the last Win32 error, so it must run right after the failing native call, before
        /// another call can overwrite that error.
        /// </summary>
        private static void ThrowIOException()
        {
            ThrowIOException(Marshal.GetLastWin32Error());
        }

        /// <summary>
        /// Static completion routine. It recovers the SerialStreamAsyncResult stored in the
        /// Overlapped and records the error code and byte count under a lock on that result. The
        /// finally frees the NativeOverlapped even if IOCompleted throws.
        /// </summary>
        unsafe static void AsyncIOCallback(uint errorCode, uint numBytes, NativeOverlapped* pOverlapped)
        {
#pragma warning disable 420
            try
            {
                SerialStreamAsyncResult ar = Overlapped.Unpack(pOverlapped).AsyncResult as SerialStreamAsyncResult;
                lock (ar)
                {
                    ar.IOCompleted(errorCode, numBytes);
                }
            }
            finally
            {
                Overlapped.Free(pOverlapped);
            }
        }

        /// <summary>
        /// Frees the overlapped first, because every wait packs a new one. On success it raises
        /// events from the mask the driver wrote, then polls the terminator without waiting. If
        /// Dispose has set it, the loop stops and signals m_eventLoopTerminated; otherwise the wait
        /// is re-armed. A non-zero error code also ends the loop and queues the 0x8 error event.
        /// </summary>
        unsafe private void WaitCommIOCallback(uint errorCode, uint numBytes, NativeOverlapped* pOverlapped)
        {
            Overlapped.Free(pOverlapped);
            if (errorCode == 0)
            {
                RaiseCommEvents(*m_pEventMask);
                if (m_eventLoopTerminator.WaitOne(0, true))
                {
                    if (!m_eventLoopTerminated.Set())
                        ThrowIOException();
                }
                else
                {
                    WaitForCommEvent();
                }
            }
            else
            {
                if (!m_eventLoopTerminated.Set())
                    ThrowIOException((int)errorCode);
                RaiseErrorEvents(unchecked((uint)(0x8)));
            }
        }

        /// <summary>
        /// Sets 9600 baud, 8 data bits, no parity, one stop bit, no handshake, infinite timeouts
        /// and queue sizes of 4096 in and 2048 out. m_dtrEnable and m_discardNull are not touched
        /// and keep false.
        /// </summary>
        private void SetDefaults()
        {
            m_portName = "COM1";
            m_baudRate = 9600;
            m_dataBits = 8;
            m_stopBits = StopBits.One;
            m_parity = Parity.None;
            m_parityReplace = 0;
            m_handshake = Handshake.None;
            m_rtsEnable = false;
            m_inBreak = false;
            m_readTimeout = -1;
            m_writeTimeout = -1;
            m_readBufferSize = 4096;
            m_writeBufferSize = 2048;
        }

        unsafe void SetBufferSizes(int readBufferSize, int writeBufferSize)
        {
            if (!IsOpen)
                throw new InvalidOperationException("Port is not open.");
            // Both sizes are cast to uint. The property setters have already rejected non-positive
            // values.
            if (NativeMethods.SetupComm(InternalHandle, (uint)readBufferSize, (uint)writeBufferSize) == 0)
                ThrowIOException();
        }

        unsafe void SetCommState(_DCB* dcb)
        {
            if (NativeMethods.SetCommState(InternalHandle, dcb) == 0)
                ThrowIOException();
        }

        unsafe void EscapeCommFunction(uint dwfunc)
        {
            if (NativeMethods.EscapeCommFunction(InternalHandle, dwfunc) == 0)
                ThrowIOException();
        }

        /// <summary>
        /// Throws when the port is closed, so every native wrapper that goes through it fails with
        /// InvalidOperationException instead of passing a closed handle.
        /// </summary>
        unsafe void* InternalHandle
        {
            get
            {
                if (!IsOpen)
                    throw new InvalidOperationException("Port is not open.");
                return m_hSerialPort.DangerousGetHandle().ToPointer();
            }
        }

        /// <summary>
        /// Queues the handlers to the thread pool instead of calling them directly, so the I/O
        /// callback does not wait on them.
        /// </summary>
        private void RaiseErrorEvents(uint dwNativeEvents)
        {
            ThreadPool.QueueUserWorkItem(ErrorCallback, new SerialErrorOccurredEventArgs((int)dwNativeEvents));  
        }

        unsafe static void SetDataBits(_DCB* dcb, int value)
        {
            // The cast keeps only the low 8 bits, so for example 8 stays 8 and 300 becomes 44.
            dcb->ByteSize = (byte)value;
        }

        unsafe static void SetDiscardNull(_DCB* dcb, bool value)
        {
            // true shifts 1 left by 11 to give 0x800 inside the cleared mask; false leaves the bit
            // clear.
            int nullflag = value ? 0x1 : 0x0;
            dcb->Bits &= ~(0x800);
            dcb->Bits |= (nullflag << 11) & 0x800;
        }

        unsafe static void SetDtrEnable(_DCB* dcb, bool value)
        {
            // true gives 1 << 4 = 0x10, which sets only the low bit of the two-bit 0x30 field;
            // false clears both bits.
            int dtrflag = value ? 0x1 : 0x0;
            dcb->Bits &= ~(0x30);
            dcb->Bits |= (dtrflag << 4) & 0x30;
        }

        /// <summary>
        /// This is an instance method because the None and XOnXOff cases copy m_rtsEnable into the
        /// 0x3000 field, where true gives 0x1000. 0x300 ends up set only for the two XOn/XOff modes
        /// and 0x4 only for the two RTS modes. In the RTS modes the 0x3000 field is forced to
        /// 0x2000 regardless of m_rtsEnable. Any other value throws.
        /// </summary>
        unsafe void SetHandshake(_DCB* dcb, Handshake value)
        {
            switch (value)
            {
                case Handshake.None:
                    dcb->Bits &= ~(0x304);
                    dcb->Bits &= ~(0x3000);
                    dcb->Bits |= ((m_rtsEnable ? 0x1 : 0x0) << 12) & 0x3000;
                    break;
                case Handshake.XOnXOff:
                    dcb->Bits &= ~(0x4);
                    dcb->Bits |= (0x300);
                    dcb->Bits &= ~(0x3000);
                    dcb->Bits |= ((m_rtsEnable ? 0x1 : 0x0) << 12) & 0x3000;
                    break;
                case Handshake.RequestToSend:
                    dcb->Bits &= ~((0x1000) | (0x300));
                    dcb->Bits |= ((0x2000) | (0x4));
                    break;
                case Handshake.RequestToSendXOnXOff:
                    dcb->Bits &= ~(0x1000);
                    dcb->Bits |= ((0x2000) | (0x300) | (0x4));
                    break;
                default:
                    throw new ArgumentOutOfRangeException("Handshake");
            }
        }

        /// <summary>
        /// None clears 0x402 and zeroes ErrorChar and Parity. Any other value sets 0x2, sets 0x400
        /// only when parityReplace is non-zero, stores parityReplace as ErrorChar and stores the
        /// enum value directly, so Parity.Even gives 2.
        /// </summary>
        unsafe static void SetParity(_DCB* dcb, Parity value, byte parityReplace)
        {
            if (value == Parity.None)
            {
                dcb->Bits &= ~(0x402);
                dcb->ErrorChar = 0;
                dcb->Parity = 0;
            }
            else
            {
                dcb->Bits |= 0x2;
                dcb->Bits &= ~(0x400);
                dcb->Bits |= (((parityReplace == 0) ? 0 : 0x1) << 10) & 0x400;
                dcb->ErrorChar = parityReplace;
                dcb->Parity = unchecked((byte)value);
            }
        }

        /// <summary>
        /// Maps One, OnePointFive and Two to the byte codes 0, 1 and 2; this order differs from the
        /// enum's own values. StopBits.None and any other value throw.
        /// </summary>
        unsafe static void SetStopBits(_DCB* dcb, StopBits value)
        {
            switch (value)
            {
                case StopBits.One:
                    dcb->StopBits = 0;
                    break;
                case StopBits.Two:
                    dcb->StopBits = 2;
                    break;
                case StopBits.OnePointFive:
                    dcb->StopBits = 1;
                    break;
                default:
                    throw new ArgumentOutOfRangeException("StopBits");
            }
        }

        /// <summary>
        /// Explicit disposal runs the full teardown in _Finalize and reaches base.Dispose(true)
        /// through the finally even if the teardown throws. The finalizer path, with disposing
        /// false, only frees the unmanaged mask and touches neither the handle nor the events.
        /// </summary>
        [HandleProcessCorruptedStateExceptions]
        override protected sealed void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
#pragma warning restore 420
            if (disposing)
            {
                try
                {
                    _Finalize();
                }
                finally 
                {
                    base.Dispose(true);
                }
            }
            else
            {
                try
                {
                    _Dispose();
                }
                finally
                {
                    base.Dispose(false);
                }
            }
        }
    }
}
