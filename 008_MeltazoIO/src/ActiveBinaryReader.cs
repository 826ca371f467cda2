using System;
using System.Diagnostics;
using System.IO;
using System.Text;
using System.Threading;

namespace Meltazo.IO
{
    /// <summary>
    /// Represents an active binary reader that asynchronously reads a stream.  Each time
    /// data is read from the stream, the <see cref="DataAvailable"/> event is fired.
    /// </summary>
    public class ActiveBinaryReader : BinaryReader
    {
        /// <summary>
        /// The source stream; bytes read from it are appended to the FIFO stream that this reader
        /// decodes from.
        /// </summary>
        private Stream m_stream;
        private byte[] m_buffer;
        /// <summary>
        /// 1 while reading, 0 when stopped; changed only through Interlocked so the read loop and
        /// StopReading agree across threads.
        /// </summary>
        private int m_isStreaming;
        private int m_maxCount;

        /// <summary>
        /// Occurs when data is available to be read from the <see cref="ActiveBinaryReader"/> stream.
        /// </summary>
        public event EventHandler DataAvailable;

        /// <summary>
        /// Occurs when an error is detected on the <see cref="ActiveBinaryReader"/> stream.
        /// </summary>
        public event EventHandler<ErrorEventArgs> ErrorOccurred;

        /// <summary>
        /// Initializes a new instance of the <see cref="ActiveBinaryReader"/> class based on the supplied <paramref name="input"/> stream.
        /// </summary>
        /// <param name="input">A readable stream.</param>
        public ActiveBinaryReader(Stream input) : this(input, new UTF8Encoding())
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="ActiveBinaryReader"/> class based on the supplied <paramref name="input"/> stream using <paramref name="encoding"/>.
        /// </summary>
        /// <param name="input">A readable stream.</param>
        /// <param name="encoding">The character encoding to use.</param>
        public ActiveBinaryReader(Stream input, Encoding encoding) : base(new FifoStream(), encoding)
        {
            // The base constructor has already created the FIFO stream, so these checks run after
            // that allocation.
            if (input is null)
            {
                throw new ArgumentNullException(nameof(input));
            }
            if (!input.CanRead)
            {
                throw new ArgumentException(Properties.Resources.Argument_StreamNotReadable);
            }

            m_stream = input;
        }

        /// <summary>
        /// Gets the length in bytes of the FIFO stream.
        /// </summary>
        /// <value>The length in bytes of the FIFO stream.</value>
        public long Length
        {
            get { return this.BaseStream.Length; }
        }

        /// <summary>
        /// Gets or sets the minimum byte count required for the <see cref="LowWatermarkBreachedWaitHandle"/> 
        /// to be signalled.
        /// </summary>
        /// <value>The low watermark.</value>
        public long LowWaterMark
        {
            get { return this.FifoStream.LowWatermark; }
            set { this.FifoStream.LowWatermark = value; }
        }

        /// <summary>
        /// Gets the wait handle that gets set when the number of bytes in the stream is greater
        /// than or equal to the number of bytes specified by the <see cref="LowWaterMark"/>
        /// property.
        /// </summary>
        /// <value>The wait handle.</value>
        public WaitHandle LowWatermarkBreachedWaitHandle
        {
            get { return this.FifoStream.LowWatermarkBreachedWaitHandle; }
        }

        #region BinaryReader Members

        /// <override />
        public override void Close()
        {
            StopReading();
            base.Close();
        }

        /// <summary>
        /// Commences the asynchronous process of reading.
        /// </summary>
        /// <param name="bufferSize">The buffer size.</param>
        public void StartReading(int bufferSize)
        {
            //  Check if already reading...
            if (Interlocked.CompareExchange(ref m_isStreaming, 1, 0) == 1)
            {
                throw new InvalidOperationException();
            }

            //  Allocate the buffer and commence reading.
            m_buffer = new byte[bufferSize];
            // Only used by TraceBuffer to track the largest chunk seen.
            m_maxCount = 0;

            // A read that completes synchronously is handled here rather than in the callback,
            // which keeps a long run of synchronous reads from nesting callbacks and growing the
            // stack.
            var result = m_stream.BeginRead(m_buffer, 0, m_buffer.Length, OnReadComplete, null);
            if ((result is not null) && result.CompletedSynchronously)
            {
                InternalReadComplete(result);
            }
        }

        /// <summary>
        /// Stops reading from the associated stream.
        /// </summary>
        public void StopReading()
        {
            //  Mark as cancelled...
            Interlocked.Exchange(ref m_isStreaming, 0);
        }
        #endregion

        #region Properties
        private FifoStream FifoStream
        {
            get { return (FifoStream)this.BaseStream; }
        }
        #endregion

        #region Implementation Methods
        /// <summary>
        /// Drains each completed read into the FIFO stream, raises DataAvailable, then issues the
        /// next read, looping for as long as reads complete synchronously. Asynchronous completions
        /// re-enter through OnReadComplete.
        /// </summary>
        private void InternalReadComplete(IAsyncResult result)
        {
            try
            {
                do
                {
                    // A zero count means the source ended; it is surfaced as EndOfStreamException,
                    // which reaches ErrorOccurred unless reading was stopped.
                    var count = m_stream.EndRead(result);
                    if (count > 0)
                    {
                        this.BaseStream.Write(m_buffer, 0, count);
                        HandleDataAvailable();
                    }
                    else if (count <= 0)
                    {
                        //  Unexpected end of stream...
                        throw new EndOfStreamException();
                    }

                    // Check if cancelled...
                    if (Interlocked.CompareExchange(ref m_isStreaming, 0, 0) == 0)
                    {
                        // Stopping takes effect only after the current chunk has been delivered; a
                        // read already issued is never cancelled.
                        break;
                    }

                    //  Get the next buffer...
                    result = m_stream.BeginRead(m_buffer, 0, m_buffer.Length, OnReadComplete, null);
                } while ((result is not null) && result.CompletedSynchronously);
            }
            catch (Exception e)
            {
                HandleError(e);
            }
        }

        /// <summary>
        /// Synchronous completions are ignored here because the caller that issued BeginRead
        /// processes them.
        /// </summary>
        private void OnReadComplete(IAsyncResult result)
        {
            if (!result.CompletedSynchronously)
            {
                InternalReadComplete(result);
            }
        }

        [Conditional("TRACE_BUFFER")]
        private void TraceBuffer(byte[] buffer, int offset, int count)
        {
            m_maxCount = (count > m_maxCount) ? count : m_maxCount;

            StringBuilder sb = new StringBuilder();
            sb.AppendFormat("TraceBuffer(byte[] buffer:{0}, int offset:{1}, int count:{2}, int maxCount:{3})", buffer.GetHashCode(), offset, count, m_maxCount);
            Trace.WriteLine(sb.ToString());

            sb = new StringBuilder();
            sb.Append("<----");
            for (int i = offset; i < count; i++)
            {
                sb.AppendFormat("{0}", buffer[i].ToString("X2"));
            }
            Trace.WriteLine(sb.ToString());
        }

        private void HandleDataAvailable()
        {
            // Copying the delegate first avoids a null call if the last handler unsubscribes
            // between the check and the call.
            EventHandler temp = this.DataAvailable;
            if (temp is not null)
            {
                temp(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Errors raised after StopReading, such as those caused by closing the stream, are
        /// swallowed.
        /// </summary>
        private void HandleError(Exception e)
        {
            // Check if cancelled...
            if (Interlocked.CompareExchange(ref m_isStreaming, 0, 0) == 0)
            {
                return;
            }

            EventHandler<ErrorEventArgs> temp = this.ErrorOccurred;
            if (temp is not null)
            {
                temp(this, new ErrorEventArgs(e));
            }
        }
        #endregion
    }
}
