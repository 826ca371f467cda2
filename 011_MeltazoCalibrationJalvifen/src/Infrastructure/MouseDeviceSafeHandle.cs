/*
 * Holds a native handle in a SafeHandle that treats zero as invalid and closes it through
 * NativeMethods.CloseHandle when the handle is released.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.InteropServices;

namespace Meltazo.Calibration.Jalvifen.Infrastructure
{
    /// <summary>Safe handle wrapping the native mouse hook handle</summary>
    public class MouseDeviceSafeHandle : SafeHandle
    {
        public MouseDeviceSafeHandle(IntPtr handle)
            : base(IntPtr.Zero, true)
        {
            SetHandle(handle);
        }

        public override bool IsInvalid
        {
            get
            {
                if (handle == IntPtr.Zero)
                {
                    return true;
                }

                return false;
            }
        }

        [SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate")]
        public IntPtr GetHandle()
        {
            // A zero handle throws instead of being returned to the caller.
            if (IsInvalid)
            {
                throw new InvalidOperationException("The handle is invalid.");
            }

            bool success = false;
            // DangerousAddRef increments the SafeHandle's reference count; ReleaseHandle is not
            // run while that count stays above zero.
            DangerousAddRef(ref success);
            return handle;
        }

        protected override bool ReleaseHandle()
        {
            return NativeMethods.CloseHandle(handle);
        }
    }
}
