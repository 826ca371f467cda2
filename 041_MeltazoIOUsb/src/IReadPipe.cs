using System;
using System.Threading;
using System.Threading.Tasks;

namespace Meltazo.IO.Usb
{
    /// <summary>
    /// A bulk or interrupt IN endpoint of a USBIO device.
    /// </summary>
    public interface IReadPipe
    {
        int EndpointAddress { get; }

        void Bind();

        void Unbind();

        void ResetPipe();

        void AbortPipe();

        Task<Int32> ReadAsync(byte[] buffer, Int32 offset, Int32 count, CancellationToken cancellationToken);

        Task<Int32> ReadAsync(byte[] buffer, Int32 offset, Int32 count);
    }
}
