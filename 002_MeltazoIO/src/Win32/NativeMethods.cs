/*
 * Declares the kernel32 imports that DeviceStream uses to open a device, move bytes synchronously
 * or through an overlapped structure, send control codes and cancel pending I/O. It also holds the
 * Win32 error numbers that DeviceStream tests for and the helpers that turn a failed call into a
 * Meltazo.IO.IOException. Each transfer import sets the last Win32 error, so WinIOError() can read
 * that error straight after the call. The three WinIOError overloads pass their arguments down to
 * the one that builds the exception.
 */
using System;
using System.ComponentModel;
using System.IO;
using System.Runtime.InteropServices;
using System.Threading;
using Microsoft.Win32.SafeHandles;

namespace Meltazo.Win32
{
    /// <summary>
    /// Win32 error codes that DeviceStream tells apart.
    /// </summary>
    internal static class Error
    {
        internal const int ERROR_FILE_NOT_FOUND = 2;
        internal const int ERROR_PATH_NOT_FOUND = 3;
        internal const int ERROR_ACCESS_DENIED = 5;
        internal const int ERROR_INVALID_HANDLE = 6;
        internal const int ERROR_HANDLE_EOF = 38;
        internal const int ERROR_INVALID_PARAMETER = 87;
        internal const int ERROR_BROKEN_PIPE = 109;
        internal const int ERROR_NO_DATA = 232;
        internal const int ERROR_OPERATION_ABORTED = 995;
        /// <summary>
        /// A start and not a failure: an overlapped request has been queued and will finish later.
        /// </summary>
        internal const int ERROR_IO_PENDING = 997;
        internal const int ERROR_TIMEOUT = 1460;
    }

    /// <summary>
    /// kernel32 file and device calls of DeviceStream, and the mapping of their errors to
    /// exceptions.
    /// </summary>
    internal static unsafe class NativeMethods
    {
        [DllImport("kernel32.dll", SetLastError = true, CharSet = CharSet.Auto)]
        internal static extern SafeFileHandle CreateFile(string lpFileName, int dwDesiredAccess, FileShare dwShareMode, IntPtr lpSecurityAttributes, FileMode dwCreationDisposition, int dwFlagsAndAttributes, IntPtr hTemplateFile);

        /// <summary>
        /// The IntPtr count form lets a caller pass no count variable, which suits overlapped calls
        /// whose count arrives on completion; the out int form below returns the count of a
        /// synchronous call.
        /// </summary>
        [DllImport("kernel32.dll", SetLastError = true)]
        internal static extern int ReadFile(SafeFileHandle handle, byte* bytes, int numBytesToRead, IntPtr numBytesRead, NativeOverlapped* overlapped);

        [DllImport("kernel32.dll", SetLastError = true)]
        internal static extern int ReadFile(SafeFileHandle handle, byte* bytes, int numBytesToRead, out int numBytesRead, NativeOverlapped* overlapped);

        [DllImport("kernel32.dll", SetLastError = true)]
        internal static extern int WriteFile(SafeFileHandle handle, byte* bytes, int numBytesToWrite, IntPtr numBytesWritten, NativeOverlapped* overlapped);

        [DllImport("kernel32.dll", SetLastError = true)]
        internal static extern int WriteFile(SafeFileHandle handle, byte* bytes, int numBytesToWrite, out int numBytesWritten, NativeOverlapped* overlapped);

        /// <summary>
        /// This overlapped form takes a NativeOverlapped pointer; the next one is the synchronous
        /// form, returning its count through out and taking the overlapped as a plain IntPtr.
        /// </summary>
        [DllImport("kernel32.dll", SetLastError = true)]
        internal static extern int DeviceIoControl(SafeFileHandle handle, int ioControlCode, IntPtr inBuffer, int inBufferSize, IntPtr outBuffer, int outBufferSize, IntPtr bytesReturned, NativeOverlapped* overlapped);

        [DllImport("kernel32.dll", SetLastError = true)]
        internal static extern int DeviceIoControl(SafeFileHandle handle, int ioControlCode, IntPtr inBuffer, int inBufferSize, IntPtr outBuffer, int outBufferSize, out int bytesReturned, IntPtr overlapped);

        /// <summary>
        /// Cancels the I/O that the calling thread has issued on this handle.
        /// </summary>
        [DllImport("kernel32.dll", SetLastError = true)]
        internal static extern int CancelIo(SafeFileHandle handle);

        /// <summary>
        /// Returns the previous mode so that a caller can restore it; SetLastError is not set here.
        /// </summary>
        [DllImport("kernel32.dll")]
        internal static extern int SetErrorMode(int newMode);

        internal static void WinIOError()
        {
            // Must run straight after the failing import, before any other call that could
            // overwrite the thread's last error.
            WinIOError(Marshal.GetLastWin32Error());
        }

        internal static void WinIOError(int errorCode)
        {
            // Reports zero bytes transferred when the caller has no count.
            WinIOError(errorCode, 0);
        }

        /// <summary>
        /// Throws the Meltazo.IO.IOException of a Win32 error, with the byte count of the failed
        /// transfer.
        /// </summary>
        internal static void WinIOError(int errorCode, int numBytes)
        {
            // A driver's own code (severity and customer bits set) is kept as it is; a system
            // error becomes its HRESULT.
            int hresult = (errorCode & unchecked((int)0xE0000000)) == unchecked((int)0xE0000000) ? errorCode : unchecked((int)0x80070000 | errorCode);
            // Win32Exception supplies the system's text for the code. For example,
            // ERROR_ACCESS_DENIED (5) gives HResult 0x80070005, while a code such as 0xE0000001
            // already has the top three bits set and passes through unchanged.
            throw new Meltazo.IO.IOException(new Win32Exception(errorCode).Message, hresult) { BytesTransferred = numBytes };
        }
    }
}
