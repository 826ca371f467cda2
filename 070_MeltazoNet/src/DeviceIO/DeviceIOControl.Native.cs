using System;
using System.ComponentModel;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading;
using System.Threading.Tasks;
using Microsoft.Win32.SafeHandles;

namespace Meltazo.Net.DeviceIO
{
    /// <summary>
    /// Opening the device and the overlapped DeviceIoControl call that completes through
    /// AsyncIOCallback.
    /// </summary>
    public partial class DeviceIOControl
    {
        private void Initialize(string path)
        {
            m_handle = DeviceStream.OpenDevice(path);
            if (!ThreadPool.BindHandle(m_handle))
            {
                m_handle.Close();
                throw new IOException(StringResources.IO_BindHandleFailed);
            }
        }

        private static unsafe Task<int> InternalControlAsync(SafeFileHandle handle, int ioControlCode, IntPtr inBuffer, int inBufferSize, IntPtr outBuffer, int outBufferSize)
        {
            if (handle == null)
            {
                throw new ArgumentNullException("handle");
            }

            var tcs = new TaskCompletionSource<int>();
            var result = new TaskCompletionAsyncResult(tcs);
            if (IOCallback == null)
            {
                IOCallback = AsyncIOCallback;
            }

            NativeOverlapped* overlapped = new Overlapped(0, 0, IntPtr.Zero, result).Pack(IOCallback, null);
            // A bound handle posts the completion to AsyncIOCallback also when the call succeeds at
            // once; only a failure other than pending is completed here.
            if (!UnsafeNativeMethods.DeviceIoControl(handle, ioControlCode, inBuffer, inBufferSize, outBuffer, outBufferSize, IntPtr.Zero, overlapped))
            {
                int errorCode = Marshal.GetLastWin32Error();
                if (errorCode != UnsafeNativeMethods.ERROR_IO_PENDING)
                {
                    Overlapped.Free(overlapped);
                    tcs.TrySetException(CreateIOException(errorCode));
                }
            }

            return tcs.Task;
        }

        private static Exception CreateIOException(int errorCode)
        {
            return new IOException(new Win32Exception(errorCode).Message, unchecked((int)0x80070000 | errorCode));
        }
    }
}
