/*
 * Wraps a DeviceStream opened on a device path as an output endpoint pipe, built like ReadPipe
 * apart from the address range and the write side. The synchronous Write adds error recovery. When
 * the stream throws an IOException, its HResult goes through UsbIOError.CheckError: a stall leads
 * to ClearHalt and a halted endpoint leads to ResetPipe. The exception is then rethrown either
 * way. The async writes forward to the stream without this recovery.
 */
using System;
using System.IO;
using System.Threading;
using System.Threading.Tasks;
using Meltazo.Net.DeviceIO;

namespace Meltazo.IO.Usb
{
    /// <exclude />
    public partial class WritePipe : IWritePipe, IDisposable
    {
        DeviceStream m_stream;
        int m_endpointAddress;

        /// <exclude />
        public WritePipe(string path, int endpointAddress, int bufferSize)
        {
            if (String.IsNullOrEmpty(path))
                throw new ArgumentNullException("path");

            if (bufferSize <= 0)
                throw new ArgumentOutOfRangeException("bufferSize");

            // Accepts only 1 to 127, the addresses with the top bit clear. Endpoint 0, the USB
            // control endpoint, is refused, as is anything from 128 up. So 0x01 passes, while 0x81
            // throws ArgumentOutOfRangeException before any stream is opened.
            if (endpointAddress > 0 && endpointAddress <= 127)
            {
                m_stream = new DeviceStream(path, bufferSize);
                m_endpointAddress = endpointAddress;
            }
            else
            {
                throw new ArgumentOutOfRangeException("endpointAddress");
            }
        }

        private void DisposeManagedResources()
        {
            if (m_stream != null)
                m_stream.Dispose();
        }

        /// <exclude />
        public virtual void Unbind()
        {
            DeviceIOControl.Control(m_stream.SafeFileHandle, unchecked((Int32)0x8094207C));
        }

        /// <exclude />
        public virtual void ResetPipe()
        {
            DeviceIOControl.Control(m_stream.SafeFileHandle, unchecked((Int32)0x80942080));
        }

        /// <exclude />
        public virtual void AbortPipe()
        {
            DeviceIOControl.Control(m_stream.SafeFileHandle, unchecked((Int32)0x80942084));
        }

        /// <exclude />
        public virtual void Write(Byte[] buffer, Int32 offset, Int32 count)
        {
            try
            {
                m_stream.Write(buffer, offset, count);
            }
            catch (IOException e)
            {
                // Only HResults with the three top bits set map to named errors; anything else
                // becomes None and falls through the switch untouched.
                UsbIOErrorCode code = UsbIOError.CheckError(e.HResult);

                switch (code)
                {
                    // A stall is answered with ClearHalt before the rethrow. The failed data is
                    // not resent, so the caller must retry the write.
                    case UsbIOErrorCode.StallPid:
                    {
                        ClearHalt();
                        break;
                    }

                    // A halted endpoint gets a ResetPipe, which sends its fixed control code on
                    // the stream's handle.
                    case UsbIOErrorCode.EndpointHalted:
                    {
                        ResetPipe();
                        break;
                    }
                }

                // Rethrows the original exception with its stack trace in every case, so the
                // caller always sees the failure. If ClearHalt or ResetPipe throws first, that
                // newer exception propagates instead.
                throw;
            }
        }

        /// <exclude />
        public virtual Task WriteAsync(Byte[] buffer, Int32 offset, Int32 count, CancellationToken cancellationToken)
        {
            // Async writes skip the stall and halt recovery above, so their exceptions reach the
            // caller unchanged through the task.
            return m_stream.WriteAsync(buffer, offset, count, cancellationToken);
        }

        /// <exclude />
        public virtual Task WriteAsync(Byte[] buffer, Int32 offset, Int32 count)
        {
            return m_stream.WriteAsync(buffer, offset, count);
        }

        /// <exclude />
        protected virtual void Dispose(Boolean disposing)
        {
            if (disposing)
            {
                DisposeManagedResources();
            }
        }

        /// <exclude />
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
    }
}
