/*
 * Exposes a device as a Stream by forwarding every read, write, seek, flush and property call to
 * an inner FileStream that Initialise sets up from the path and buffer size. Behaviour such as
 * seeking or asynchronous IO is therefore whatever that FileStream provides. The class itself adds
 * argument checks, the SafeFileHandle accessor and dispose handling. If validation or Initialise
 * fails, the constructor disposes the base Stream before the exception leaves. Dispose releases
 * the inner stream before the base.
 */
using System;
using System.IO;
using System.Threading;
using System.Threading.Tasks;
using Microsoft.Win32.SafeHandles;

namespace Meltazo.Net.DeviceIO
{
    /// <summary>
    /// Stream for reading from and writing to a device.
    /// </summary>
    public partial class DeviceStream : Stream
    {
        #region Constructors

        public DeviceStream(string path, int bufferSize)
        {
            // Set only after Initialise returns, so the finally block can tell a failed
            // construction from a successful one without catching the exception.
            bool initialised = false;

            try
            {
                if (string.IsNullOrEmpty(path))
                {
                    throw new ArgumentNullException("path");
                }

                if (bufferSize <= 0)
                {
                    // Zero and negative sizes are rejected before anything is opened.
                    throw new ArgumentOutOfRangeException("bufferSize", StringResources.ArgumentOutOfRange_NeedPosNum);
                }

                Initialise(path, bufferSize);
                initialised = true;
            }
            finally
            {
                if (!initialised)
                {
                    // Calls the base Stream's Dispose(bool) directly rather than this class's
                    // override, so OnDispose does not run for a half-built object; the original
                    // exception still propagates.
                    base.Dispose(true);
                }
            }
        }

        #endregion

        #region Stream Members

        public override IAsyncResult BeginRead(byte[] array, int offset, int numBytes, AsyncCallback userCallback, object stateObject)
        {
            // The callback and state go straight to the FileStream, so the IAsyncResult passed to
            // EndRead must be the one returned here.
            return m_stream.BeginRead(array, offset, numBytes, userCallback, stateObject);
        }

        public override int EndRead(IAsyncResult asyncResult)
        {
            return m_stream.EndRead(asyncResult);
        }

        public override int Read(byte[] array, int offset, int count)
        {
            return m_stream.Read(array, offset, count);
        }

        public override Task<int> ReadAsync(byte[] array, int offset, int count, CancellationToken cancellationToken)
        {
            return m_stream.ReadAsync(array, offset, count, cancellationToken);
        }

        public override int ReadByte()
        {
            return m_stream.ReadByte();
        }

        public override IAsyncResult BeginWrite(byte[] array, int offset, int numBytes, AsyncCallback userCallback, object stateObject)
        {
            return m_stream.BeginWrite(array, offset, numBytes, userCallback, stateObject);
        }

        public override void EndWrite(IAsyncResult asyncResult)
        {
            m_stream.EndWrite(asyncResult);
        }

        public override void Write(byte[] array, int offset, int count)
        {
            m_stream.Write(array, offset, count);
        }

        public override Task WriteAsync(byte[] array, int offset, int count, CancellationToken cancellationToken)
        {
            return m_stream.WriteAsync(array, offset, count, cancellationToken);
        }

        public override void WriteByte(byte value)
        {
            m_stream.WriteByte(value);
        }

        public override void Flush()
        {
            m_stream.Flush();
        }

        public override Task FlushAsync(CancellationToken cancellationToken)
        {
            return m_stream.FlushAsync(cancellationToken);
        }

        public override long Seek(long offset, SeekOrigin origin)
        {
            // Seek, SetLength, Length and Position throw whatever the inner FileStream throws, for
            // instance when its CanSeek is false.
            return m_stream.Seek(offset, origin);
        }

        public override void SetLength(long value)
        {
            m_stream.SetLength(value);
        }

        public override bool CanRead
        {
            get { return m_stream.CanRead; }
        }

        public override bool CanSeek
        {
            get { return m_stream.CanSeek; }
        }

        public override bool CanWrite
        {
            get { return m_stream.CanWrite; }
        }

        public override long Length
        {
            get { return m_stream.Length; }
        }

        public override long Position
        {
            get { return m_stream.Position; }
            set { m_stream.Position = value; }
        }

        #endregion

        #region Public Properties

        public virtual SafeFileHandle SafeFileHandle
        {
            // Gives the inner FileStream's handle, for example to pass to DeviceIOControl's static
            // Control overloads.
            get { return m_stream.SafeFileHandle; }
        }

        #endregion

        #region IDisposable Members

        [System.Runtime.ExceptionServices.HandleProcessCorruptedStateExceptions]
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                try
                {
                    // The finally ensures base.Dispose(true) runs even if disposing the inner
                    // stream throws.
                    OnDispose();
                }
                finally
                {
                    base.Dispose(true);
                }
            }
            else
            {
                // On the finalizer path the inner FileStream is left alone, since it may already
                // have been finalized.
                base.Dispose(false);
            }
        }

        #endregion

        #region IDisposable Methods

        private void OnDispose()
        {
            // The null check lets this run without throwing when m_stream was never assigned.
            IDisposable stream = m_stream;
            if (stream != null)
            {
                stream.Dispose();
            }
        }

        #endregion

        #region Private Variables
        private FileStream m_stream;
        #endregion
    }
}
