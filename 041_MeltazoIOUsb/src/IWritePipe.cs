/*
 * Describes a bulk OUT endpoint that is bound to its handle and written synchronously or
 * asynchronously. After a stall it can be recovered by checking IsHalted and calling ClearHalt.
 */
using System;
using System.Threading;
using System.Threading.Tasks;

namespace Meltazo.IO.Usb
{
    /// <summary>
    /// A bulk OUT endpoint of a USBIO device.
    /// </summary>
    public interface IWritePipe
    {
        int EndpointAddress { get; }

        void Bind();

        void Unbind();

        void ResetPipe();

        void AbortPipe();

        bool IsHalted();

        void ClearHalt();

        void Write(Byte[] buffer, Int32 offset, Int32 count);

        Task WriteAsync(Byte[] buffer, Int32 offset, Int32 count, CancellationToken cancellationToken);

        Task WriteAsync(Byte[] buffer, Int32 offset, Int32 count);
    }
}
