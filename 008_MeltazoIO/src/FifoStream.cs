/*
 * Queues bytes between a writer and a reader in a growable ring buffer guarded by one lock. Write
 * copies bytes in behind the newest one and grows the array when they would not fit; Read copies
 * out from the oldest one, in two pieces when the data wraps. Every change to the held count calls
 * UpdateWatermark, which keeps the ManualResetEvent in step so that a consumer can wait on the
 * handle instead of polling Read. Position, Seek and SetLength throw NotSupportedException, and
 * after Dispose both Read and Write throw ObjectDisposedException.
 */
using System;
using System.IO;
using System.Threading;

namespace Meltazo.IO
{
    /// <summary>
    /// A first-in first-out byte stream: Write appends, Read takes from the front and returns at
    /// most the bytes held, without waiting. The low-watermark handle is set while at least
    /// LowWatermark bytes are held.
    /// </summary>
    public class FifoStream : Stream
    {
        public FifoStream()
        {
            // Starts at 4096 bytes; Write doubles the size, or more, as needed, and nothing
            // shrinks it.
            m_buffer = new byte[4096];
            // Starts unset because no bytes are held yet.
            m_event = new ManualResetEvent(false);
        }

        public long LowWatermark
        {
            get { lock (m_lock) { return m_lowWatermark; } }
            set
            {
                if (value < 0)
                {
                    throw new ArgumentOutOfRangeException("value", Properties.Resources.ArgumentOutOfRange_NeedNonNegNum);
                }

                lock (m_lock)
                {
                    m_lowWatermark = value;
                    // Re-evaluated at once, so a changed threshold takes effect without waiting
                    // for the next read or write.
                    UpdateWatermark();
                }
            }
        }

        public WaitHandle LowWatermarkBreachedWaitHandle
        {
            get { return m_event; }
        }

        public override bool CanRead
        {
            // Both directions stay open until Dispose sets m_closed.
            get { return !m_closed; }
        }

        public override bool CanSeek
        {
            get { return false; }
        }

        public override bool CanWrite
        {
            get { return !m_closed; }
        }

        public override long Length
        {
            get { lock (m_lock) { return m_count; } }
        }

        public override long Position
        {
            get { throw new NotSupportedException(); }
            set { throw new NotSupportedException(); }
        }

        /// <summary>
        /// Discards the bytes held.
        /// </summary>
        public override void Flush()
        {
            lock (m_lock)
            {
                // Dropping the bytes only needs the counters reset; the array keeps its size.
                m_head = 0;
                m_count = 0;
                UpdateWatermark();
            }
        }

        public override int Read(byte[] buffer, int offset, int count)
        {
            CheckArguments(buffer, offset, count);
            lock (m_lock)
            {
                CheckClosed();
                // Never waits: with 3 bytes held, a request for 10 returns 3, and with none held
                // it returns 0.
                int read = Math.Min(count, m_count);
                // Example: with capacity 8, head 6 and a read of 5, first is 2 (slots 6 and 7),
                // and the other 3 bytes come from slot 0 on.
                int first = Math.Min(read, m_buffer.Length - m_head);
                Buffer.BlockCopy(m_buffer, m_head, buffer, offset, first);
                Buffer.BlockCopy(m_buffer, 0, buffer, offset + first, read - first);
                m_head = (m_head + read) % m_buffer.Length;
                m_count -= read;
                UpdateWatermark();
                return read;
            }
        }

        public override void Write(byte[] buffer, int offset, int count)
        {
            CheckArguments(buffer, offset, count);
            lock (m_lock)
            {
                CheckClosed();
                if (m_count + count > m_buffer.Length)
                {
                    // Grows to the larger of double the size and exactly what is needed; for
                    // example, 4096 bytes held plus 10000 written gives 14096.
                    var grown = new byte[Math.Max(m_buffer.Length * 2, m_count + count)];
                    // Unwraps the held bytes into the new array so that the oldest one sits at
                    // index 0, which is why the head resets to 0.
                    int first = Math.Min(m_count, m_buffer.Length - m_head);
                    Buffer.BlockCopy(m_buffer, m_head, grown, 0, first);
                    Buffer.BlockCopy(m_buffer, 0, grown, first, m_count - first);
                    m_buffer = grown;
                    m_head = 0;
                }

                // The free space can wrap too, so the incoming bytes are split into at most two
                // copies, one up to the array's end and one from slot 0.
                int tail = (m_head + m_count) % m_buffer.Length;
                int part = Math.Min(count, m_buffer.Length - tail);
                Buffer.BlockCopy(buffer, offset, m_buffer, tail, part);
                Buffer.BlockCopy(buffer, offset + part, m_buffer, 0, count - part);
                m_count += count;
                UpdateWatermark();
            }
        }

        public override long Seek(long offset, SeekOrigin origin)
        {
            throw new NotSupportedException();
        }

        public override void SetLength(long value)
        {
            throw new NotSupportedException();
        }

        protected override void Dispose(bool disposing)
        {
            // Sets the flag that CheckClosed tests, so later reads and writes throw and CanRead
            // and CanWrite report false.
            m_closed = true;
            base.Dispose(disposing);
        }

        void UpdateWatermark()
        {
            // The count > 0 test keeps the event unset on an empty stream, even when LowWatermark
            // is 0.
            if (m_count > 0 && m_count >= m_lowWatermark)
            {
                m_event.Set();
            }
            else
            {
                m_event.Reset();
            }
        }

        void CheckClosed()
        {
            if (m_closed)
            {
                throw new ObjectDisposedException(GetType().Name);
            }
        }

        static void CheckArguments(byte[] buffer, int offset, int count)
        {
            if (buffer == null)
            {
                throw new ArgumentNullException("buffer");
            }

            if (offset < 0 || count < 0)
            {
                throw new ArgumentOutOfRangeException(offset < 0 ? "offset" : "count", Properties.Resources.ArgumentOutOfRange_NeedNonNegNum);
            }

            // Written as a subtraction so that offset + count cannot overflow an int.
            if (buffer.Length - offset < count)
            {
                throw new ArgumentException(Properties.Resources.Argument_InvalidOffLen);
            }
        }

        readonly object m_lock = new object();
        readonly ManualResetEvent m_event;
        byte[] m_buffer;
        int m_head;
        int m_count;
        long m_lowWatermark;
        volatile bool m_closed;
    }
}
