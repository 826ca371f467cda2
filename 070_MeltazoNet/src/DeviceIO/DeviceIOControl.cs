/*
 * Issues device IO control requests on a handle that is either given directly or set up from a
 * path passed to Initialize. Every Control and ControlAsync overload, instance or static, funnels
 * into InternalControlAsync, and the synchronous ones block on the returned task. The handle is
 * bound to the thread pool so that overlapped completions can reach AsyncIOCallback. That callback
 * unpacks the TaskCompletionAsyncResult attached to the Overlapped and completes its task. Dispose
 * closes the handle, so the instance owns whatever handle it was given.
 */
using System;
using System.IO;
using System.Threading;
using System.Threading.Tasks;
using Microsoft.Win32.SafeHandles;

namespace Meltazo.Net.DeviceIO
{
    /// <summary>
    /// Sends IO control codes to a device driver.
    /// </summary>
    public partial class DeviceIOControl : IDisposable
    {
        #region Constructors

        public DeviceIOControl(SafeFileHandle handle)
        {
            if (handle == null)
            {
                throw new ArgumentNullException("handle");
            }

            if (handle.IsClosed || handle.IsInvalid)
            {
                throw new ArgumentException(StringResources.Argument_FileHandleClosedOrInvalid, "handle");
            }

            m_handle = handle;

            // Binding routes completions of overlapped operations on this handle to thread-pool IO
            // threads. If binding fails, the handle passed in is closed before the exception is
            // thrown, so the caller must not use it afterwards.
            if (!ThreadPool.BindHandle(handle))
            {
                m_handle.Close();
                throw new IOException(StringResources.IO_BindHandleFailed);
            }
        }

        public DeviceIOControl(string path)
        {
            m_path = path;

            // An empty string is also rejected, with ArgumentNullException.
            if (string.IsNullOrEmpty(path))
            {
                throw new ArgumentNullException("path");
            }

            Initialize(path);
        }

        #endregion

        #region Public Methods

        public int Control(int ioControlCode, IntPtr inBuffer, int inBufferSize, IntPtr outBuffer, int outBufferSize)
        {
            Task<int> task = InternalControlAsync(m_handle, ioControlCode, inBuffer, inBufferSize, outBuffer, outBufferSize);
            // Blocks the calling thread; a fault set on the task surfaces as an AggregateException
            // wrapping the IOException, not as the IOException itself.
            task.Wait();
            return task.Result;
        }

        public int Control(int ioControlCode, IntPtr inBuffer, int inBufferSize)
        {
            // Passes IntPtr.Zero with size 0 as the output buffer, for codes that return no data.
            Task<int> task = InternalControlAsync(m_handle, ioControlCode, inBuffer, inBufferSize, IntPtr.Zero, 0);
            task.Wait();
            return task.Result;
        }

        public int Control(int ioControlCode)
        {
            Task<int> task = InternalControlAsync(m_handle, ioControlCode, IntPtr.Zero, 0, IntPtr.Zero, 0);
            task.Wait();
            return task.Result;
        }

        /// <summary>
        /// Static overloads use the caller's handle directly; nothing here binds it to the thread
        /// pool or closes it.
        /// </summary>
        public static int Control(SafeFileHandle handle, int ioControlCode, IntPtr inBuffer, int inBufferSize, IntPtr outBuffer, int outBufferSize)
        {
            Task<int> task = InternalControlAsync(handle, ioControlCode, inBuffer, inBufferSize, outBuffer, outBufferSize);
            task.Wait();
            return task.Result;
        }

        public static int Control(SafeFileHandle handle, int ioControlCode, IntPtr inBuffer, int inBufferSize)
        {
            Task<int> task = InternalControlAsync(handle, ioControlCode, inBuffer, inBufferSize, IntPtr.Zero, 0);
            task.Wait();
            return task.Result;
        }

        public static int Control(SafeFileHandle handle, int ioControlCode)
        {
            Task<int> task = InternalControlAsync(handle, ioControlCode, IntPtr.Zero, 0, IntPtr.Zero, 0);
            task.Wait();
            return task.Result;
        }

        public Task<int> ControlAsync(int ioControlCode, IntPtr inBuffer, int inBufferSize, IntPtr outBuffer, int outBufferSize)
        {
            return InternalControlAsync(m_handle, ioControlCode, inBuffer, inBufferSize, outBuffer, outBufferSize);
        }

        public static Task<int> ControlAsync(SafeFileHandle handle, int ioControlCode, IntPtr inBuffer, int inBufferSize, IntPtr outBuffer, int outBufferSize)
        {
            return InternalControlAsync(handle, ioControlCode, inBuffer, inBufferSize, outBuffer, outBufferSize);
        }

        #endregion

        #region Public Properties

        public string Name
        {
            get { return m_path; }
        }

        public SafeFileHandle SaveFileHandle
        {
            get { return m_handle; }
        }

        #endregion

        #region Private Methods

        private static unsafe void AsyncIOCallback(uint errorCode, uint numBytes, NativeOverlapped* pOverlapped)
        {
            // The AsyncResult stored on the Overlapped is expected to be a
            // TaskCompletionAsyncResult; the as cast yields null for any other type.
            TaskCompletionAsyncResult result = Overlapped.Unpack(pOverlapped).AsyncResult as TaskCompletionAsyncResult;

            try
            {
                // Only an error with zero bytes transferred faults the task; if any bytes arrived,
                // their count becomes the result even when errorCode is nonzero. For example,
                // errorCode 0 with numBytes 12 completes the task with 12.
                if (numBytes == 0 && errorCode != 0)
                {
                    Exception exception = CreateIOException((int)errorCode);
                    result.TrySetException(exception);
                }
                else
                {
                    result.TrySetResult((int)numBytes);
                }
            }
            finally
            {
                // Frees the native overlapped structure whichever branch ran, so each completion
                // releases it exactly once.
                Overlapped.Free(pOverlapped);
            }
        }

        private static void ThrowIOException(int errorCode)
        {
            throw CreateIOException(errorCode);
        }

        private static void ThrowIOException()
        {
            // Reads the thread's last Win32 error, so this must be called straight after the
            // failing native call.
            throw CreateIOException((int)UnsafeNativeMethods.GetLastError());
        }

        #endregion

        #region IDisposable Members

        protected virtual void Dispose(bool disposing)
        {
            if (disposing)
            {
                OnDispose();
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion

        #region IDisposable Methods

        private void OnDispose()
        {
            // Closes the handle even when it came from the caller through the SafeFileHandle
            // constructor.
            m_handle.Close();
        }

        #endregion

        #region Private Variables
        private string m_path;
        private SafeFileHandle m_handle;
        private static IOCompletionCallback IOCallback;
        #endregion
    }
}
