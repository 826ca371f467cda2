/*
 * Wraps a DeviceStream opened on a device path as an input endpoint pipe. The constructor checks
 * its arguments and opens the stream. The async reads forward to that stream, and the three
 * pipe-control calls send fixed I/O control codes on its handle. The stream is the only shared
 * state: it is created once in the constructor and released by Dispose, and every other member
 * reads it.
 */
using System;
using System.Threading;
using System.Threading.Tasks;
using Meltazo.Net.DeviceIO;

namespace Meltazo.IO.Usb
{
    /// <exclude />
    public partial class ReadPipe : IReadPipe, IDisposable
    {
        DeviceStream m_stream;
        int m_endpointAddress;

        /// <exclude />
        public ReadPipe(string path, int endpointAddress, int bufferSize)
        {
            // Null and empty paths both raise ArgumentNullException.
            if (String.IsNullOrEmpty(path))
                throw new ArgumentNullException("path");

            if (bufferSize <= 0)
                throw new ArgumentOutOfRangeException("bufferSize");

            // Only 0x80 to 0xFF are accepted, the byte values with the top bit set, which in USB
            // endpoint addresses marks the device-to-host direction. So 0x81 passes, while 0x01
            // throws ArgumentOutOfRangeException before any stream is opened.
            if (endpointAddress >= 0x80 && endpointAddress <= 0xFF)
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
            // Passes only the stream's handle and a fixed control code, with no data buffer. This
            // and the next two calls differ only in the code they send.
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
        public virtual int EndpointAddress
        {
            get { return m_endpointAddress; }
        }

        /// <exclude />
        public virtual Task<Int32> ReadAsync(byte[] buffer, Int32 offset, Int32 count, CancellationToken cancellationToken)
        {
            // Returns the stream's task directly, so its result is the byte count the stream
            // reports and any fault surfaces from the task.
            return m_stream.ReadAsync(buffer, offset, count, cancellationToken);
        }

        /// <exclude />
        public virtual Task<Int32> ReadAsync(byte[] buffer, Int32 offset, Int32 count)
        {
            return m_stream.ReadAsync(buffer, offset, count);
        }

        /// <exclude />
        protected virtual void Dispose(Boolean disposing)
        {
            // With disposing false nothing is done, because the only resource held here is the
            // managed stream.
            if (disposing)
            {
                DisposeManagedResources();
            }
        }

        /// <exclude />
        public void Dispose()
        {
            Dispose(true);
            // Dispose(true) releases the stream, and SuppressFinalize then tells the runtime that
            // no finalizer run is needed for this object.
            GC.SuppressFinalize(this);
        }
    }
}
