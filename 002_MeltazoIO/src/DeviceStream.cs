using Microsoft.Win32.SafeHandles;
using Meltazo.Win32;
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Security;
using System.Security.Permissions;
using System.Threading;

namespace Meltazo.IO
{
	/// <summary>
	/// Stream over a Win32 device handle. In overlapped mode every operation, including the
	/// blocking Read, Write and Control, is issued as an overlapped request and then waited on with
	/// the read or write timeout. Seek, Length, Position and SetLength always throw.
	/// </summary>
	public class DeviceStream : Stream
	{
		#region Constructors
		
		/// <summary>
		/// Used by SyncStream, which forwards every call to the wrapped stream. The handle stays
		/// null here, which Dispose and the finalizer both allow for.
		/// </summary>
		internal DeviceStream()
		{ }

		public DeviceStream(SafeFileHandle handle, FileAccess access) : this(handle, access, false) 
		{ 
		}


		/// <summary>
		/// Opens the path for read and write with read/write sharing; isAsync picks overlapped
		/// mode.
		/// </summary>
		public DeviceStream(string path, bool isAsync)
		{
			Init(path, FileMode.Open, FileAccess.ReadWrite, FileShare.ReadWrite, isAsync ? FileOptions.Asynchronous : 0);
		}


		[SecurityPermissionAttribute(SecurityAction.Demand, Flags=SecurityPermissionFlag.UnmanagedCode)]
		public DeviceStream(SafeFileHandle handle, FileAccess access, bool isAsync)
		{
			// Checks the handle before anything is stored, so an invalid handle never reaches the
			// fields.
			if (handle == null || handle.IsInvalid)
				throw new ArgumentException(DeviceStreamResources.Arg_InvalidHandle, "handle");

			m_handle = handle;

			if (access < FileAccess.Read || access > FileAccess.ReadWrite)
				throw new ArgumentOutOfRangeException("access", DeviceStreamResources.ArgumentOutOfRange_Enum);

			m_isAsync = isAsync;
			m_readTimeout = 1000;
			m_writeTimeout = 1000;
			m_canRead = 0 != (access & FileAccess.Read);
			m_canWrite = 0 != (access & FileAccess.Write);
			// An overlapped handle must be bound to the thread pool before any request is issued;
			// otherwise AsyncFSCallback never runs and the wait handles are never set.
			if (m_isAsync)
			{
				bool bindHandleIsThreadPoolThread = false;
				try
				{
					bindHandleIsThreadPoolThread = ThreadPool.BindHandle(m_handle);
				}
				catch (ApplicationException)
				{
					// failed to bind because the handle is already bound
					throw new ArgumentException(DeviceStreamResources.Arg_HandleNotAsync);
				}
				if (!bindHandleIsThreadPoolThread)
					throw new IOException(DeviceStreamResources.IO_BindHandleFailed);
			}

			// For a synchronous stream, a zero-byte read or write is issued to probe the handle's mode.
			if (!m_isAsync)
				VerifyHandleIsSync();
		}


		#endregion


		#region Dispose

		/// <summary>
		/// Only the managed path closes the handle. The finalizer path leaves the SafeFileHandle to
		/// its own finalization.
		/// </summary>
		protected override void Dispose(bool disposing)
		{
			try
			{
				if (disposing)
				{
					// Remember that this instance has been closed.
					// Prevent ourselves from allowing write operations after closing a stream.
					if (m_handle != null && !m_handle.IsClosed) 
						m_handle.Dispose();

					// Clearing these makes later Read, Write and Control calls throw
					// NotSupportedException rather than touch the closed handle.
					m_canRead = false;
					m_canWrite = false;
				}
			}
			finally
			{
				base.Dispose(disposing);
			}
		}

		#endregion

		#region IO Completion Callback

		/// <summary>
		/// Runs on a thread-pool I/O thread when an overlapped request completes. Every field is
		/// written before the event is set, so a waiter in EndXxx always sees the final error code
		/// and byte count.
		/// </summary>
		static unsafe private void AsyncFSCallback(uint errorCode, uint numBytes, NativeOverlapped *pOverlapped)
		{
			// Unpack overlapped
			Overlapped overlapped = Overlapped.Unpack(pOverlapped);
			// Extract async result from overlapped 
			DeviceStreamAsyncResult asyncResult = (DeviceStreamAsyncResult)overlapped.AsyncResult;

			// Handle reading from & writing to closed pipes.  While I'm not sure
			// this is entirely necessary anymore, maybe it's possible for 
			// an async read on a pipe to be issued and then the pipe is closed,
			// returning this error.  This may very well be necessary.
			if (errorCode == Error.ERROR_BROKEN_PIPE || errorCode == Error.ERROR_NO_DATA)
				errorCode = 0;

			// Record status and number of bytes read
			asyncResult._errorCode = (int)errorCode;
			asyncResult._completedSynchronously = false;
			asyncResult._isComplete = true;
			asyncResult._numBytes = (int)numBytes;

            // Tell the waiting thread that the IO has completed.
			ManualResetEvent handle = asyncResult._waitHandle;
            // If the event cannot be signalled, the waiting End call would block until its
            // timeout, so this is raised as an I/O error.
            if (handle != null && !handle.Set())
                NativeMethods.WinIOError();  

			// Call user-provided callback
			AsyncCallback callback = asyncResult._userCallback;
			if (callback != null)
				callback(asyncResult);
		}

		#endregion

		#region Async Read

		/// <summary>
		/// Falls back to the base class's delegate-based BeginRead when the handle is not
		/// overlapped. EndRead makes the same split.
		/// </summary>
		[HostProtection(SecurityAction.LinkDemand, ExternalThreading=true)]
		public override IAsyncResult BeginRead(byte[] buffer, int offset, int count, AsyncCallback callback, object state)
		{
			if (buffer == null)
				throw new ArgumentNullException("buffer");
			if (offset < 0)
				throw new ArgumentOutOfRangeException("offset", DeviceStreamResources.ArgumentOutOfRange_NeedNonNegNum);
			if (count < 0)
				throw new ArgumentOutOfRangeException("count", DeviceStreamResources.ArgumentOutOfRange_NeedNonNegNum);
			if ((buffer.Length - offset) < count)
				throw new ArgumentException(DeviceStreamResources.Argument_InvalidOffLen);

			if (m_handle.IsClosed) 
				throw new ObjectDisposedException(null, DeviceStreamResources.ObjectDisposed_StreamClosed);
			if (!CanRead)
				throw new NotSupportedException(DeviceStreamResources.NotSupported_UnreadableStream);

			if (!m_isAsync)
				return base.BeginRead(buffer, offset, count, callback, state);

			return BeginReadCore(buffer, offset, count, callback, state);
		}


		/// <summary>
		/// Same flow as BeginReadCore, but for DeviceIoControl. No user callback or state is
		/// stored, because only ControlCore calls it and it waits right away. The output buffer is
		/// pinned by Pack for the life of the request.
		/// </summary>
		unsafe private DeviceStreamAsyncResult BeginControlCore(
			int ioControlCode, IntPtr inBuffer, int inBufferSize, IntPtr outBuffer, int outBufferSize)
		{
			// Create userData object and save the users state
			DeviceStreamAsyncResult userData = new DeviceStreamAsyncResult();
			userData._userCallback = null;
			userData._userStateObject = null;
			userData._isWrite = false;

			// Allocate an event handle, give it to the asyncResult, and give it to the overlapped Ant.
			// The overlapped's destructor will close it, or we do it below.
			ManualResetEvent waitHandle = new ManualResetEvent(false);
			userData._waitHandle = waitHandle;
			// The result object rides in the Overlapped so that AsyncFSCallback can recover it
			// from the native pointer.
			Overlapped overlapped = new Overlapped(0,0, (IntPtr)0, userData);

			// Get a Function Pointer for the Overlapped Callback method to give to Win32
			NativeOverlapped* pOverlapped = overlapped.Pack(IOCallback, outBuffer);

            // Store the unmanaged pointer in the asyncResult, so the callback can free it later
            userData._overlapped = pOverlapped;

			// Make the ioctl request
			int hr = 0;
			int r = ControlFileNative(m_handle, ioControlCode, inBuffer, inBufferSize, outBuffer, outBufferSize, pOverlapped, out hr);
			// -1 means the native call failed; ERROR_IO_PENDING is the normal answer for a request
			// that is still in flight.
			if (r == -1)
			{
				// We're calling the AsyncFSCallback method ourselves here.
				// AsyncFSCallback will free the overlapped.
				if (hr == Error.ERROR_BROKEN_PIPE)
				{
					// Clears the status word in the native overlapped before the result is
					// completed inline.
					pOverlapped->InternalLow = (IntPtr)0;
					userData.CallUserCallback();
					return userData;
				}
				else if (hr == Error.ERROR_IO_PENDING)
					// OK, the IO will continue in the background.
					return userData;       
				else if (hr == Error.ERROR_HANDLE_EOF)
					throw new EndOfStreamException(DeviceStreamResources.EOF_ReadBeyondEOF);      
				else
					NativeMethods.WinIOError(hr);
			}

			return userData;
		}


		/// <summary>
		/// Pack pins the byte array until Overlapped.Free in EndRead, so the buffer must not move
		/// while the kernel fills it.
		/// </summary>
		unsafe private DeviceStreamAsyncResult BeginReadCore(byte[] bytes, int offset, int numBytes, AsyncCallback userCallback, object stateObject)
		{
			// Create userData object and save the users state
			DeviceStreamAsyncResult userData = new DeviceStreamAsyncResult();
			userData._userCallback = userCallback;
			userData._userStateObject = stateObject;
			userData._isWrite = false;

			// Allocate an event handle, give it to the asyncResult, and give it to the overlapped Ant.
			// The overlapped's destructor will close it, or we do it below.
			ManualResetEvent waitHandle = new ManualResetEvent(false);
			userData._waitHandle = waitHandle;
			Overlapped overlapped = new Overlapped(0,0, (IntPtr)0, userData);

			// Get a Function Pointer for the Overlapped Callback method to give to Win32
			NativeOverlapped* pOverlapped = overlapped.Pack(IOCallback, bytes);

            // Store the unmanaged pointer in the asyncResult, so the callback can free it later
            userData._overlapped = pOverlapped;

			// Make the read request
			int hr = 0;
			int r = ReadFileNative(m_handle, bytes, offset, numBytes, pOverlapped, out hr);
			// Failure handling runs only for a -1 return. A successful inline completion still
			// reports through the completion port, so the result is returned as is.
			if (r == -1 && numBytes != -1)			// NOTE: this is a hack for network pipes
			{
				// We're calling the AsyncFSCallback method ourselves here.
				// AsyncFSCallback will free the overlapped.
				if (hr == Error.ERROR_BROKEN_PIPE)
				{
					pOverlapped->InternalLow = (IntPtr)0;
					userData.CallUserCallback();
					return userData;
				}
				else if (hr == Error.ERROR_IO_PENDING)
					// OK, the IO will continue in the background.
					return userData;       
				else if (hr == Error.ERROR_HANDLE_EOF)
					throw new EndOfStreamException(DeviceStreamResources.EOF_ReadBeyondEOF);      
				else
					NativeMethods.WinIOError(hr);
			}

			return userData;
		}

		#endregion

		#region Async write

		/// <summary>
		/// Same split as BeginRead: overlapped handles use BeginWriteCore, other handles use the
		/// base class.
		/// </summary>
		[HostProtection(SecurityAction.LinkDemand, ExternalThreading=true)]
		public override IAsyncResult BeginWrite(byte[] buffer, int offset, int count, AsyncCallback callback, object state)
		{
			if (buffer == null)
				throw new ArgumentNullException("buffer");
			if (offset < 0)
				throw new ArgumentOutOfRangeException("offset", DeviceStreamResources.ArgumentOutOfRange_NeedNonNegNum);
			if (count < 0)
				throw new ArgumentOutOfRangeException("count", DeviceStreamResources.ArgumentOutOfRange_NeedNonNegNum);
			if ((buffer.Length - offset) < count)
				throw new ArgumentException(DeviceStreamResources.Argument_InvalidOffLen);

			if (m_handle.IsClosed)
				throw new ObjectDisposedException(null, DeviceStreamResources.ObjectDisposed_StreamClosed);
			if (!CanWrite)
				throw new NotSupportedException(DeviceStreamResources.NotSupported_UnwritableStream);

			if (!m_isAsync)
				return base.BeginWrite(buffer, offset, count, callback, state);

			return BeginWriteCore(buffer, offset, count, callback, state);
		}


		/// <summary>
		/// Mirrors BeginReadCore with _isWrite set, which EndWrite requires and EndRead rejects.
		/// </summary>
		unsafe private DeviceStreamAsyncResult BeginWriteCore(byte[] buffer, int offset, int count, AsyncCallback callback, object state)
		{
			// Create userData object and save the users state
			DeviceStreamAsyncResult userData = new DeviceStreamAsyncResult();
			userData._userCallback = callback;
			userData._userStateObject = state;
			userData._isWrite = true;

			// Allocate an event handle, give it to the asyncResult, and give it to the overlapped Ant.
			// The overlapped's destructor will close it, or we do it below.
			ManualResetEvent waitHandle = new ManualResetEvent(false);
			userData._waitHandle = waitHandle;
			Overlapped overlapped = new Overlapped(0,0, (IntPtr)0, userData);

			// Get a Function Pointer for the Overlapped Callback method to give to Win32
			NativeOverlapped* pOverlapped = overlapped.Pack(IOCallback, buffer);

            // Store the unmanaged pointer in the asyncResult, so the callback can free it later
            userData._overlapped = pOverlapped;

			// Make the write request
			int hr = 0;
			int r = WriteFileNative(m_handle, buffer, offset, count, pOverlapped, out hr);
			if (r == -1 && count != -1)			// NOTE: this is a hack for network pipes
			{
				// We're calling the AsyncFSCallback method ourselves here.
				// AsyncFSCallback will free the overlapped.
				if (hr == Error.ERROR_NO_DATA)
				{
					userData.CallUserCallback();
					return userData;
				}
				else if (hr == Error.ERROR_IO_PENDING)
					// OK, the IO will continue in the background.
					return userData;       
				else if (hr == Error.ERROR_HANDLE_EOF)
					throw new EndOfStreamException(DeviceStreamResources.EOF_ReadBeyondEOF);      
				else
					NativeMethods.WinIOError(hr);
			}

			return userData;
		}

		#endregion
      
        #region EndXxx
        /// <summary>
        /// Waits with the write timeout. It rejects write results, so only results from
        /// BeginControlCore or BeginReadCore pass.
        /// </summary>
        unsafe private int EndControl(IAsyncResult asyncResult)
        {
            if (asyncResult == null)
                throw new ArgumentNullException("asyncResult");
            if (!m_isAsync)
                throw new ArgumentException(DeviceStreamResources.InvalidOperation_UnexpectedCall);

            // Verify that this is our type of IAsyncResult, this isn't an EndRead
            // for a completely different stream, and that we weren't passed the 
            // same result object twice.
            DeviceStreamAsyncResult userData;
            try 
            {
                userData = (DeviceStreamAsyncResult)asyncResult;
            }
            catch (InvalidCastException)
            {
                throw new ArgumentException(DeviceStreamResources.Arg_WrongAsyncResult);
            }
            if (userData == null || userData._isWrite)
                throw new ArgumentException(DeviceStreamResources.Arg_WrongAsyncResult);
            // This is the same as calling EndRead twice.
            if (1 == Interlocked.CompareExchange(ref userData._EndXxxCalled, 1, 0))
                throw new ArgumentException(DeviceStreamResources.InvalidOperation_EndControlCalledMultiple);

            //
            //  Wait until the asynchronous operation to complete.
            //
            WaitHandle waitHandle = userData._waitHandle;
            if (waitHandle != null)
            {
                try
                {
                    // On timeout the request is cancelled, then waited on again for up to the same
                    // period so that the completion can still be recorded before the overlapped is
                    // freed. With a 1000 ms timeout, an End call can block for up to about 2000
                    // ms. A nonzero error after cancellation is reported as ERROR_TIMEOUT; a zero
                    // error keeps the byte count.
                    if (!waitHandle.WaitOne(m_writeTimeout, false))
                    {
                        NativeMethods.CancelIo(m_handle);
                        waitHandle.WaitOne(m_writeTimeout, false);
                        if (userData._errorCode != 0)
                            userData._errorCode = Error.ERROR_TIMEOUT;
                    }
                }
                finally
                {
                    // Closed in finally, so the event is released even if the wait throws.
                    waitHandle.Close();
                }
            }

            // Freed only after the wait, because the kernel may write into the overlapped and the
            // pinned buffer until the request completes.
            NativeOverlapped* overlapped = userData._overlapped;
            if (overlapped != null) 
                Overlapped.Free(overlapped);

            // Now check for any error during the read.
            if (userData._errorCode != 0)
                NativeMethods.WinIOError(userData._errorCode, userData._numBytes);

            return userData._numBytes;
        }


		/// <summary>
		/// Waits with the read timeout. It rejects write results, so a control result is also
		/// accepted here.
		/// </summary>
		unsafe public override int EndRead(IAsyncResult asyncResult)
		{
			if (asyncResult == null)
				throw new ArgumentNullException("asyncResult");
			if (!m_isAsync) 
				return base.EndRead(asyncResult);

			// Verify that this is our type of IAsyncResult, this isn't an EndRead
			// for a completely different stream, and that we weren't passed the 
			// same result object twice.
			DeviceStreamAsyncResult userData;
			try 
			{
				userData = (DeviceStreamAsyncResult)asyncResult;
			}
			catch (InvalidCastException)
			{
				throw new ArgumentException(DeviceStreamResources.Arg_WrongAsyncResult);
			}
			if (userData == null || userData._isWrite)
				throw new ArgumentException(DeviceStreamResources.Arg_WrongAsyncResult);
			// This is the same as calling EndRead twice.
			if (1 == Interlocked.CompareExchange(ref userData._EndXxxCalled, 1, 0))
				throw new ArgumentException(DeviceStreamResources.InvalidOperation_EndReadCalledMultiple);

			//
			//  Wait until the asynchronous operation to complete.
			//
			WaitHandle waitHandle = userData._waitHandle;
			if (waitHandle != null)
			{
				try
				{
					if (!waitHandle.WaitOne(m_readTimeout, false))
					{
						NativeMethods.CancelIo(m_handle);
						waitHandle.WaitOne(m_readTimeout, false);
						if (userData._errorCode != 0)
							userData._errorCode = Error.ERROR_TIMEOUT;
					}
				}
				finally
				{
					waitHandle.Close();
				}
			}

			NativeOverlapped* overlapped = userData._overlapped;
			if (overlapped != null) 
				Overlapped.Free(overlapped);

			// Now check for any error during the read.
			if (userData._errorCode != 0)
				NativeMethods.WinIOError(userData._errorCode, userData._numBytes);

			return userData._numBytes;
		}


		/// <summary>
		/// Same wait, cancel and free sequence as EndRead, using the write timeout and returning no
		/// count.
		/// </summary>
		unsafe public override void EndWrite(IAsyncResult asyncResult)
		{
			if (asyncResult == null)
				throw new ArgumentNullException("asyncResult");
			if (!m_isAsync)
			{
				base.EndWrite(asyncResult);
				return;             
			}

			// Verify that this is our type of IAsyncResult, this isn't an EndRead
			// for a completely different stream, and that we weren't passed the 
			// same result object twice.
			DeviceStreamAsyncResult userData;
			try 
			{
				userData = (DeviceStreamAsyncResult)asyncResult;
			}
			catch (InvalidCastException)
			{
				throw new ArgumentException(DeviceStreamResources.Arg_WrongAsyncResult);
			}
			if (userData == null || !userData._isWrite)
				throw new ArgumentException(DeviceStreamResources.Arg_WrongAsyncResult);
			// This is the same as calling EndRead twice.
			if (1 == Interlocked.CompareExchange(ref userData._EndXxxCalled, 1, 0))
				throw new ArgumentException(DeviceStreamResources.InvalidOperation_EndWriteCalledMultiple);

			//
			//  Wait until the asynchronous operation to complete.
			//
			WaitHandle waitHandle = userData._waitHandle;
			if (waitHandle != null)
			{
				try
				{
					if ( !waitHandle.WaitOne(m_writeTimeout, false) )
					{
						NativeMethods.CancelIo(m_handle);
						waitHandle.WaitOne(m_writeTimeout, false);
						if (userData._errorCode != 0)
							userData._errorCode = Error.ERROR_TIMEOUT;
					}
				}
				finally
				{
					waitHandle.Close();
				}
			}

			NativeOverlapped* overlapped = userData._overlapped;
			if (overlapped != null) 
				Overlapped.Free(overlapped);

			// Now check for any error during the read.
			if (userData._errorCode != 0)
				NativeMethods.WinIOError(userData._errorCode, userData._numBytes);
		}
        #endregion

		#region Finilize
        /// <summary>
        /// Skips Dispose for an instance that has no handle, such as a SyncStream.
        /// </summary>
        ~DeviceStream()
        {
            if (m_handle != null)
				Dispose(false);
        }
		#endregion

		#region Flush

		public override void Flush()
		{ }

		#endregion

		#region Init
		
		/// <summary>
		/// Opens the device with CreateFile and sets the default timeouts of 1000 ms for reads and
		/// writes.
		/// </summary>
		[SecurityPermissionAttribute(SecurityAction.Demand, Flags=SecurityPermissionFlag.UnmanagedCode)]
		internal void Init(string path, FileMode mode, FileAccess access, FileShare share, FileOptions options)
		{	
			m_fileName = path;
			m_readTimeout = 1000;
			m_writeTimeout = 1000;

			if (path == null)
				throw new ArgumentNullException("path", DeviceStreamResources.ArgumentNull_Path);
			if (path.Length == 0)
				throw new ArgumentException(DeviceStreamResources.Argument_EmptyPath);
			if (mode < FileMode.CreateNew || mode > FileMode.Append)
				throw new ArgumentOutOfRangeException("mode", DeviceStreamResources.ArgumentOutOfRange_Enum);
			if (access < FileAccess.Read || access > FileAccess.ReadWrite)
				throw new ArgumentOutOfRangeException("access", DeviceStreamResources.ArgumentOutOfRange_Enum);

			// Suppresses the system's critical-error dialog while opening. The previous mode is
			// restored in finally, even when CreateFile fails.
			int oldMode = NativeMethods.SetErrorMode(SEM_FAILCRITICALERRORS);
			try
			{
				const int GENERIC_READ = unchecked((int)0x80000000);
				const int GENERIC_WRITE = 0x40000000;

				// Starts from read plus write and removes the half not asked for. FileAccess.Read
				// leaves only GENERIC_READ, Write only GENERIC_WRITE, and ReadWrite keeps both.
				int initAccess = GENERIC_READ | GENERIC_WRITE;

				if ( access == FileAccess.Write )
					initAccess &= ~GENERIC_READ;

				if ( access == FileAccess.Read )
					initAccess &= ~GENERIC_WRITE;

				// FileOptions are passed straight through as flags, so Asynchronous opens the
				// handle for overlapped I/O. SYNCHRONIZE is always added to the requested access.
				m_handle = NativeMethods.CreateFile(
					path,
					initAccess,
					share,
					IntPtr.Zero,
					mode,
					(int)options | SYNCHRONIZE,
					IntPtr.Zero);

				if (m_handle.IsInvalid==true)
				{ 
					// Return a meaningful error, using the RID if possible.
					int hr = Marshal.GetLastWin32Error();
					// Throws, so nothing below runs with an invalid handle.
					NativeMethods.WinIOError(hr);
				}
			}
			finally
			{
				NativeMethods.SetErrorMode(oldMode);
			}

			m_isAsync = (options & FileOptions.Asynchronous) != 0;
			if (m_isAsync) 
			{
				bool b = false;

				new SecurityPermission(SecurityPermissionFlag.UnmanagedCode).Assert();
				try 
				{
					b = ThreadPool.BindHandle(m_handle);
				}
				finally 
				{
					CodeAccessPermission.RevertAssert();
					// A handle that failed to bind is closed here, so a failed Init never leaves
					// an open handle behind.
					if (b == false)
						m_handle.Close(); // If _handle is not bound correctly, it will not be closed then
				}

				if (!b)
					throw new IOException(DeviceStreamResources.IO_BindHandleFailed);
			}

			// Taken from the requested access, not probed on the handle.
			m_canRead = (access & FileAccess.Read) != 0;			// Might be lying.
			m_canWrite = (access & FileAccess.Write) != 0;			// Might be lying.
		}

		#endregion
		#region Read

		/// <summary>
		/// Argument and state checks happen before ReadCore. The ObjectDisposedException relies on
		/// the handle still being set after Dispose.
		/// </summary>
		public override int Read([In, Out] byte[] buffer, int offset, int count)
		{
			if (buffer == null)
				throw new ArgumentNullException("buffer", DeviceStreamResources.ArgumentNull_Buffer);
			if (offset < 0)
				throw new ArgumentOutOfRangeException("offset", DeviceStreamResources.ArgumentOutOfRange_NeedNonNegNum);
			if (count < 0)
				throw new ArgumentOutOfRangeException("count", DeviceStreamResources.ArgumentOutOfRange_NeedNonNegNum);
			if (buffer.Length - offset < count)
				throw new ArgumentException(DeviceStreamResources.Argument_InvalidOffLen);

			if (m_handle.IsClosed)
				throw new ObjectDisposedException(null, DeviceStreamResources.ObjectDisposed_StreamClosed);
			if (!CanRead)
				throw new NotSupportedException(DeviceStreamResources.NotSupported_UnreadableStream);

			return ReadCore(buffer, offset, count);
		}

        /// <summary>
        /// In overlapped mode a blocking read is Begin followed by End, and is bounded by
        /// ReadTimeout. Sync mode returns the count straight from ReadFile.
        /// </summary>
        unsafe private int ReadCore(byte[] buffer, int offset, int count)
		{
            if (m_isAsync)
            {
                IAsyncResult async = BeginReadCore(buffer, offset, count, null, null);
                return EndRead(async);
            }

			int hr = 0;
			int r = ReadFileNative(m_handle, buffer, offset, count, null, out hr);
			// A broken pipe is read as end of data and returns 0. ERROR_INVALID_PARAMETER is taken
			// to mean an overlapped handle was used without an overlapped structure.
			if (r == -1)
			{
				// Note: This should work, but may not.  Some protocols 
				// may not set the error (ie, others may use 0xC0000011).
				if (hr == Error.ERROR_BROKEN_PIPE)
				{
					// This handles EOF only.  I hope this is right.
					r = 0;
				}
 
				else if (hr == Error.ERROR_INVALID_PARAMETER)
				{
					// This handles trying to do a synchronous read on an async 
					// handle.
					throw new ArgumentException(DeviceStreamResources.Arg_HandleNotSync);
				}
				else
					NativeMethods.WinIOError(hr);
			}
			return r;
		}


        /// <summary>
        /// Returns the byte count, or -1 with the Win32 error in hr. In overlapped mode the count
        /// is 0, and the real count arrives later through AsyncFSCallback.
        /// </summary>
        unsafe private int ReadFileNative(SafeFileHandle handle, byte[] buffer, int offset, int count, NativeOverlapped *overlapped, out int hr) 
        {
            // Checked again here because the array can be shared with another thread.
            if (buffer.Length - offset < count)
                throw new ArgumentOutOfRangeException("offset", DeviceStreamResources.IndexOutOfRange_IORaceCondition);

            // An empty array returns before fixed, which would give a null pointer for it. An
            // empty count on a non-empty array still goes to ReadFile.
            if (buffer.Length == 0) {
                hr = 0;			// No error
                return 0;
            }

            //Read from a file in a 32Bit friendly way
            int r;
            int numBytesRead = 0;

            // queue an async ReadFile operation and pass in a packed overlapped
            fixed(byte * p = buffer)
            {
                if (m_isAsync){
                    r = NativeMethods.ReadFile(handle, p + offset, count, IntPtr.Zero, overlapped);
                }
                else {
                    r = NativeMethods.ReadFile(handle, p + offset, count, out numBytesRead, null);
                }
            }
            
			if (r==0)
			{
				hr = Marshal.GetLastWin32Error();            
				// Marks the SafeFileHandle invalid, so later calls do not reuse a handle the OS
				// has rejected.
				if (hr == Error.ERROR_INVALID_HANDLE)
					m_handle.SetHandleAsInvalid();
				return -1;
			}

			hr = 0;
			return numBytesRead;
		}

		#endregion

		#region Seek

		public override long Seek(long offset, SeekOrigin origin)
		{
			throw new NotSupportedException(DeviceStreamResources.NotSupported_UnseekableStream);
		}

		#endregion

		#region SetLength

		public override void SetLength(long value)
		{
			throw new NotSupportedException(DeviceStreamResources.NotSupported_UnseekableStream);
		}


		/// <summary>
		/// The zero-byte probe returns ERROR_INVALID_PARAMETER when a handle opened for overlapped
		/// I/O is used synchronously. A handle with neither read nor write access is not probed.
		/// </summary>
		unsafe private void VerifyHandleIsSync()
		{
			// While the OS supports using ReadFile & WriteFile with overlapped
			// and synchronous handles, this class does not use it that way.
            
			// Verify that the user didn't pass in a handle that has been opened
			// for overlapped I/O.  
			byte[] bytes = new byte[1];
			int hr = 0;

			if (m_canRead)
				ReadFileNative(m_handle, bytes, 0, 0, null, out hr);
			else if (m_canWrite)
				WriteFileNative(m_handle, bytes, 0, 0, null, out hr);

			if (hr == Error.ERROR_INVALID_PARAMETER)
				throw new ArgumentException(DeviceStreamResources.Arg_HandleNotSync);
			if (hr == Error.ERROR_INVALID_HANDLE)
				NativeMethods.WinIOError(hr);
		}
		#endregion

		#region Write

		public override void Write(byte[] buffer, int offset, int count)
		{
			if (buffer == null)
				throw new ArgumentNullException("buffer", DeviceStreamResources.ArgumentNull_Buffer);
			if (offset < 0)
				throw new ArgumentOutOfRangeException("offset", DeviceStreamResources.ArgumentOutOfRange_NeedNonNegNum);
			if (count < 0)
				throw new ArgumentOutOfRangeException("count", DeviceStreamResources.ArgumentOutOfRange_NeedNonNegNum);
			if (buffer.Length - offset < count)
				throw new ArgumentException(DeviceStreamResources.Argument_InvalidOffLen);

			if (m_handle.IsClosed)
				throw new ObjectDisposedException(null, DeviceStreamResources.ObjectDisposed_StreamClosed);
			if (!CanWrite)
				throw new NotSupportedException(DeviceStreamResources.NotSupported_UnwritableStream);

			WriteCore(buffer, offset, count);
		}


        /// <summary>
        /// Same split as ReadCore. In overlapped mode the write is bounded by WriteTimeout.
        /// </summary>
        unsafe private void WriteCore(byte[] buffer, int offset, int count)
		{
			if (m_isAsync)
			{
				IAsyncResult asyncResult = BeginWriteCore(buffer, offset, count, null, null);
				EndWrite(asyncResult);
			}
			else
			{
				int hr = 0;
				int r = WriteFileNative(m_handle, buffer, offset, count, null, out hr);
				// A closed pipe makes the write silently succeed. ERROR_INVALID_PARAMETER gets its
				// own message; every other error is thrown as is.
				if (r == -1)
				{
					// Give a very specific error for pipe closing.
					if (hr == Error.ERROR_NO_DATA)
						return; 
					if (hr == Error.ERROR_INVALID_PARAMETER)
						throw new IOException(DeviceStreamResources.IO_FileTooLongOrHandleNotSync);

					NativeMethods.WinIOError(hr);
				}
			}
		}

                
        /// <summary>
        /// Mirrors ReadFileNative and returns -1 with the error in errorCode.
        /// </summary>
        unsafe private int WriteFileNative(SafeFileHandle handle, byte[] buffer, int offset, int count, NativeOverlapped *overlapped, out int errorCode) 
        {
            if (buffer.Length - offset < count)
                throw new ArgumentOutOfRangeException("offset", DeviceStreamResources.IndexOutOfRange_IORaceCondition);

            if (buffer.Length == 0) {
                errorCode = 0;			// No error
                return 0;
            }

			// Write from the file in a 32-bit friendly way.
			int r;
			int numBytesWritten = 0;

			// Queue an async WriteFile operation and pass in a packed overlapped
			fixed(byte * p = buffer)
			{
				if (m_isAsync)
				{
					r =  NativeMethods.WriteFile(handle, p + offset, count, IntPtr.Zero, overlapped);
				}
				else 
				{
					r = NativeMethods.WriteFile(handle, p + offset, count, out numBytesWritten, null);
				}
			}

			if (r == 0)
			{
				errorCode = Marshal.GetLastWin32Error();
				if (errorCode == Error.ERROR_INVALID_HANDLE)
					m_handle.SetHandleAsInvalid();
				return -1;
			}

			errorCode = 0;
			return numBytesWritten;
		}
		#endregion

		#region Control

		public virtual int Control(int ioControlCode)
		{
			return Control(ioControlCode, IntPtr.Zero, 0, IntPtr.Zero, 0);
		}


		public virtual int Control(int ioControlCode, IntPtr inBuffer, int inBufferSize)
		{
			return Control(ioControlCode, inBuffer, inBufferSize, IntPtr.Zero, 0);	
		}

		
		/// <summary>
		/// Requires both read and write access, so a stream opened one way only cannot send control
		/// requests.
		/// </summary>
		public virtual int Control(int ioControlCode, IntPtr inBuffer, int inBufferSize, IntPtr outBuffer, int outBufferSize)
		{
			if (m_handle.IsClosed)
				throw new ObjectDisposedException(null, DeviceStreamResources.ObjectDisposed_StreamClosed);
			if (!CanRead)
				throw new NotSupportedException(DeviceStreamResources.NotSupported_UnreadableStream);
			if (!CanWrite)
				throw new NotSupportedException(DeviceStreamResources.NotSupported_UnwritableStream);

			return ControlCore(ioControlCode, inBuffer, inBufferSize, outBuffer, outBufferSize);
		}

		/// <summary>
		/// Overlapped handles go through BeginControlCore and EndControl and are bounded by
		/// WriteTimeout. Sync handles return the DeviceIoControl byte count.
		/// </summary>
		unsafe private int ControlCore(int ioControlCode, IntPtr inBuffer, int inBufferSize, IntPtr outBuffer, int outBufferSize)
		{
            if (m_isAsync)
            {
                IAsyncResult async = BeginControlCore(ioControlCode, inBuffer, inBufferSize, outBuffer, outBufferSize);
                return EndControl(async);
            }

			int hr = 0;
			int r = ControlFileNative(m_handle, ioControlCode, inBuffer, inBufferSize, outBuffer, outBufferSize, null, out hr);
			if (r == -1)
			{
				// Note: This should work, but may not.  Some protocols 
				// may not set the error (ie, others may use 0xC0000011).
			
				if (hr == Error.ERROR_BROKEN_PIPE)
				{
					// This handles EOF only.  I hope this is right.
					r = 0;
				}
 				else if (hr == Error.ERROR_INVALID_PARAMETER)
				{
					// This handles trying to do a synchronous request on an async 
					// handle.
					throw new ArgumentException(DeviceStreamResources.Arg_HandleNotSync);
				}
				else
					NativeMethods.WinIOError(hr);
			}
         
			return r;
		}

		/// <summary>
		/// Returns bytes returned, or -1 with the Win32 error. As with reads, the count is 0 in
		/// overlapped mode.
		/// </summary>
		unsafe private int ControlFileNative(SafeFileHandle handle, int ioControlCode, IntPtr inBuffer, int inBufferSize, IntPtr outBuffer, int outBufferSize, NativeOverlapped *overlapped, out int errorCode) 
		{
			int r;
			int numBytesReturned = 0;

			if (m_isAsync)
			{
				r = NativeMethods.DeviceIoControl(handle, ioControlCode, inBuffer, inBufferSize, outBuffer, outBufferSize, IntPtr.Zero, overlapped);
			}
			else
			{
				r = NativeMethods.DeviceIoControl(handle, ioControlCode, inBuffer, inBufferSize, outBuffer, outBufferSize, out numBytesReturned, IntPtr.Zero);
			}

			if (r == 0)
			{
				errorCode = Marshal.GetLastWin32Error();
				// The handle is marked invalid only on ERROR_INVALID_HANDLE.
				if (errorCode != Error.ERROR_IO_PENDING && errorCode != Error.ERROR_BROKEN_PIPE && errorCode == Error.ERROR_INVALID_HANDLE)
					m_handle.SetHandleAsInvalid();
				return -1;
			}

			errorCode = 0;
			return numBytesReturned;
		}

		#endregion



		#region Properties
		
		public override bool CanRead
		{
			get { return m_canRead; }
		}


		public override bool CanSeek
		{
			get { return false; }
		}


		public override bool CanWrite
		{
			get { return m_canWrite; }
		}


		public virtual bool IsAsync
		{
			get { return m_isAsync; }
		}


		public override long Length
		{ 
			get { throw new NotSupportedException(DeviceStreamResources.NotSupported_UnseekableStream); }
		}


		/// <summary>
		/// Falls back to a fixed placeholder for streams built from a handle, which have no path.
		/// </summary>
		public virtual string Name
		{
			get 
			{
				if (m_fileName == null)
					return "<UnknownFileName>";
				else
					return m_fileName; 
			}
		}


		public override long Position 
		{ 
			get { throw new NotSupportedException(DeviceStreamResources.NotSupported_UnseekableStream); }
			set { throw new NotSupportedException(DeviceStreamResources.NotSupported_UnseekableStream); }
		}


		// This is a window onto our underlying OS handle
		public virtual SafeFileHandle SafeFileHandle
		{ 
			[SecurityPermissionAttribute(SecurityAction.LinkDemand,      Flags=SecurityPermissionFlag.UnmanagedCode)]
			[SecurityPermissionAttribute(SecurityAction.InheritanceDemand, Flags=SecurityPermissionFlag.UnmanagedCode)]
			get { return m_handle; }
		}


		/// <summary>
		/// No range check is made. The value goes directly to WaitHandle.WaitOne, where -1 means
		/// wait forever.
		/// </summary>
		public override int ReadTimeout
		{
			get { return m_readTimeout; }
			set { m_readTimeout = value; }
		}


		public override int WriteTimeout
		{
			get { return m_writeTimeout; }
			set { m_writeTimeout = value; }
		}
		#endregion

		#region Synchronized

		/// <summary>
		/// Returns the argument unchanged if it is already wrapped, so locks are never nested
		/// twice.
		/// </summary>
		[ComVisible(false)]
		[HostProtection(SecurityAction.LinkDemand, Synchronization=true)]
		public static DeviceStream Synchronized(DeviceStream stream)
		{
			if (stream == null)
				throw new ArgumentNullException("stream");

			if (stream is SyncStream) 
				return stream;

			return new SyncStream(stream);
		}


		/// <summary>
		/// Each call locks on the wrapped stream, so code that locks the same object elsewhere is
		/// serialised with the wrapper. Property getters that only read flags or timeouts are not
		/// locked.
		/// </summary>
		private sealed class SyncStream : DeviceStream
		{
			private DeviceStream m_stream;

			public SyncStream(DeviceStream stream)
			{
				if (stream == null)
					throw new ArgumentNullException("stream");

				m_stream = stream;
			}


			[HostProtection(SecurityAction.LinkDemand, ExternalThreading=true)]
			public override IAsyncResult BeginRead(byte[] buffer, int offset, int count, AsyncCallback callback, object state)
			{
				IAsyncResult result;
				// The lock covers only issuing the request. The wait happens in EndRead, which
				// takes the lock again.
				lock(m_stream)
				{
					result = m_stream.BeginRead(buffer, offset, count, callback, state);
				}
				return result;
			}


			[HostProtection(SecurityAction.LinkDemand, ExternalThreading=true)]
			public override IAsyncResult BeginWrite(byte[] buffer, int offset, int count, AsyncCallback callback, object state)
			{
				IAsyncResult result;
				lock(m_stream)
				{
					result = m_stream.BeginWrite(buffer, offset, count, callback, state);
				}
				return result;
			}


			/// <summary>
			/// Disposes the inner stream under the same lock, so no wrapped call can run alongside
			/// closing it.
			/// </summary>
			protected override void Dispose(bool disposing)
			{
				lock(m_stream)
				{
					try
					{
						if (disposing)
							m_stream.Dispose();
					}
					finally
					{
						base.Dispose(disposing);
					}
				}
			}


			/// <summary>
			/// The wait for completion happens inside the lock, so other wrapped calls block until
			/// the read finishes or times out.
			/// </summary>
			public override int EndRead(IAsyncResult asyncResult)
			{
				int result;
				lock(m_stream)
				{
					result = m_stream.EndRead(asyncResult);
				}
				return result;
			}


			public override void EndWrite(IAsyncResult asyncResult)
			{
				lock(m_stream)
				{
					m_stream.EndWrite(asyncResult);
				}
			}


			public override void Flush()
			{
				lock(m_stream)
				{
					m_stream.Flush();
				}
			}


			public override int Read([In, Out] byte[] bytes, int offset, int count)
			{
				int result;
				lock(m_stream)
				{
					result = m_stream.Read(bytes, offset, count);
				}
				return result;
			}


			public override int ReadByte()
			{
				int result;
				lock(m_stream)
				{
					result = m_stream.ReadByte();
				}
				return result;
			}


			public override long Seek(long offset, SeekOrigin origin)
			{
				long result;
				lock(m_stream)
				{
					result = m_stream.Seek(offset, origin);
				}
				return result;
			}


			public override void SetLength(long length)
			{
				lock(m_stream)
				{
					m_stream.SetLength(length);
				}
			}


			public override void Write(byte[] bytes, int offset, int count)
			{
				lock(m_stream)
				{
					m_stream.Write(bytes, offset, count);
				}
			}

			public override void WriteByte(byte b)
			{
				lock(m_stream)
				{
					m_stream.WriteByte(b);
				}
			}


			public override int Control(int ioControlCode)
			{
				int result;
				lock(m_stream)
				{
					result = m_stream.Control(ioControlCode);
				}
				return result;
			}


			public override int Control(int ioControlCode, IntPtr inBuffer, int inBufferSize)
			{
				int result;
				lock(m_stream)
				{
					result = m_stream.Control(ioControlCode, inBuffer, inBufferSize);
				}
				return result;
			}


			public override int Control(int ioControlCode, IntPtr inBuffer, int inBufferSize, IntPtr outBuffer, int outBufferSize)
			{
				int result;
				lock(m_stream)
				{
					result = m_stream.Control(ioControlCode, inBuffer, inBufferSize, outBuffer, outBufferSize);
				}
				return result;
			}


			public override bool CanRead
			{
				get { return m_stream.CanRead; }
			}


			public override bool CanSeek
			{
				get { return m_stream.CanSeek; }
			}


			[ComVisible(false)]
			public override bool CanTimeout
			{
				get { return m_stream.CanTimeout; }
			}


			public override bool CanWrite 
			{
				get { return m_stream.CanWrite; }
			}


			public override bool IsAsync
			{
				get { return m_stream.IsAsync; }
			}


			public override string Name
			{
				get { return m_stream.Name; }
			}


			public override long Length
			{
				get { 
					long r;
					lock(m_stream)
					{
						r = m_stream.Length;
					}
					return r;
				}
			}


			public override long Position
			{
				get {
					long r;
					lock(m_stream)
					{
						r = m_stream.Position;
					}
					return r;
				}
				set {
					lock(m_stream)
					{
						m_stream.Position = value;
					}
				}
			}


			[ComVisible(false)]
			public override int ReadTimeout 
			{
				get { return m_stream.ReadTimeout; }
				set { m_stream.ReadTimeout = value; } 
			}


			[ComVisible(false)]
			public override int WriteTimeout 
			{
				get { return m_stream.WriteTimeout; }
				set { m_stream.WriteTimeout = value; }
			}
		}
		#endregion

		#region Fields
		
		private const int FILE_ATTRIBUTE_ENCRYPTED = 0x00004000;
		private const int FILE_ATTRIBUTE_NORMAL = 0x00000080;
		private const int FILE_BEGIN = 0;
		private const int FILE_CURRENT = 1;
		private const int FILE_END = 2;
		private const int FILE_FLAG_OVERLAPPED = unchecked((int)0x40000000);
		private const int SEM_FAILCRITICALERRORS = 1;
		private const int SYNCHRONIZE = 0x00100000;
		/// <summary>
		/// Held in a static field so that the delegate passed to Pack is never collected while
		/// requests are in flight.
		/// </summary>
		private static readonly unsafe IOCompletionCallback IOCallback = new IOCompletionCallback(AsyncFSCallback);

		internal const int GENERIC_READ = unchecked((int)0x80000000);
		private const int GENERIC_WRITE = 0x40000000;

		private bool m_canRead;
		private bool m_canWrite;
		private bool m_isAsync;
		private int m_readTimeout;
		private int m_writeTimeout;

		private SafeFileHandle m_handle;
		private string m_fileName;

		#endregion
	}
}
