using System;
using System.Collections.Concurrent;
using System.IO;
using System.Threading;
using System.Threading.Tasks;

namespace Meltazo.IO
{
    /// <summary>
    /// Provides a buffered stream that is used to read data.
    /// </summary>
    public class BufferedStream : Stream
    {
        /// <summary>
        /// Count of bytes queued but not yet read; changed only through Interlocked because Write
        /// runs without the semaphore.
        /// </summary>
        private long m_length;
        /// <summary>
        /// The pending task's AsyncState holds the byte count a waiting ReadAsync needs.
        /// </summary>
        private TaskCompletionSource<int> m_pendingRead;
        private ConcurrentQueue<byte[]> m_buffers;
        private SemaphoreSlim m_semaphore;
        /// <summary>
        /// The chunk currently being read from and the read position inside it; a read can stop
        /// partway through a chunk.
        /// </summary>
        private byte[] m_topBuffer;
        private int m_topOffset;

        /// <summary>
        /// Creates a new instance of a <see cref="BufferedStream"/>.
        /// </summary>
        public BufferedStream()
        {
            // Starts as a completed task that needs int.MaxValue bytes, so Write never completes
            // it before any reader waits.
            m_pendingRead = new TaskCompletionSource<int>(int.MaxValue);
            m_pendingRead.SetResult(0);
            m_buffers = new ConcurrentQueue<byte[]>();
            m_semaphore = new SemaphoreSlim(1);
        }

        #region stream overrides
        public override bool CanRead
        {
            get { return true; }
        }

        public override bool CanSeek
        {
            get { return false; }
        }

        public override bool CanWrite
        {
            get { return true; }
        }

        public override void Flush()
        {
            // Throws if a reader holds the semaphore for more than one second.
            if (!m_semaphore.Wait(1000))
            {
                throw new SynchronizationLockException();
            }

            try
            {
                var count = 0L;
                byte[] buffer;
                while (m_buffers.TryDequeue(out buffer))
                {
                    count += buffer.Length;
                }

                // Subtracts what was dequeued plus the bytes left unread in the top chunk that is
                // dropped.
                count += m_topBuffer is null ? 0 : m_topBuffer.Length - m_topOffset;
                Interlocked.Add(ref m_length, -count);

                m_topBuffer = null;
                m_topOffset = 0;
            }
            finally
            {
                m_semaphore.Release();
            }
        }

        /// <summary>
        /// Gets the number of bytes buffered.
        /// </summary>
        /// <value>The length of this stream in bytes.</value>
        public override long Length
        {
            get
            {
                long temp = 0;
                // Exchanging into the local copies the 64-bit field atomically, so the read cannot
                // tear on 32-bit platforms.
                Interlocked.Exchange(ref temp, m_length);
                return temp;
            }
        }

        /// <summary>
        /// Not supported.
        /// </summary>
        /// <value>A <see cref="NotSupportedException"/> is always thrown.</value>
        public override long Position
        {
            get { throw new NotSupportedException(); }
            set { throw new NotSupportedException(); }
        }

        /// <summary>
        /// Reads data from the buffered stream.
        /// </summary>
        /// <param name="buffer">The buffer that will contain the data read.</param>
        /// <param name="offset">The buffer offset.</param>
        /// <param name="count">The number of bytes to read.</param>
        /// <returns>The number of bytes read.</returns>
        /// <exception cref="System.ArgumentNullException">
        /// <c>buffer</c> is a null reference.
        /// </exception>
        /// <exception cref="System.ArgumentException">
        /// <c>offset</c> is out of range.
        /// -or-
        /// <c>count</c> is out of range.
        /// </exception>
        public override int Read(byte[] buffer, int offset, int count)
        {
            if (buffer is null)
            {
                throw new ArgumentNullException(nameof(buffer));
            }

            if (offset < 0)
            {
                throw new ArgumentException(nameof(offset));
            }

            if (count < 0)
            {
                throw new ArgumentException(nameof(count));
            }

            if (count > buffer.Length - offset)
            {
                throw new ArgumentException(nameof(count));
            }

            // Prevent this stream from doubling up reads.
            if (!m_semaphore.Wait(100))
            {
                // If another read holds the semaphore for 100 ms, this returns 0 bytes, which a
                // caller can mistake for end of stream.
                return 0;
            }

            try
            {
                return InternalRead(buffer, offset, count);
            }
            finally
            {
                m_semaphore.Release();
            }
        }

        /// <summary>
        /// Not supported.
        /// </summary>
        public override long Seek(long offset, SeekOrigin origin)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Not supported.
        /// </summary>
        public override void SetLength(long value)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Writes data to the buffered stream.
        /// </summary>
        /// <param name="buffer">The buffer containing the data to be written.</param>
        /// <param name="offset">The buffer offset.</param>
        /// <param name="count">The number of bytes to write.</param>
        /// <exception cref="System.ArgumentNullException"><c>buffer</c> is a null reference.</exception>
        /// <exception cref="System.ArgumentException">
        /// <c>offset</c> is out of range.
        /// -or-
        /// <c>count</c> is out of range.
        /// </exception>
        public override void Write(byte[] buffer, int offset, int count)
        {
            if (buffer is null)
            {
                throw new ArgumentNullException(nameof(buffer));
            }

            if (offset < 0)
            {
                throw new ArgumentException(nameof(offset));
            }

            if (count < 0)
            {
                throw new ArgumentException(nameof(count));
            }

            if (count > buffer.Length - offset)
            {
                throw new ArgumentException(nameof(count));
            }

            // The data is copied, so the caller may reuse its buffer as soon as Write returns.
            var temp = new byte[count];
            Buffer.BlockCopy(buffer, offset, temp, 0, count);
            m_buffers.Enqueue(temp);

            // Check if we have a waiting task...
            Interlocked.Add(ref m_length, count);
            var completion = m_pendingRead;
            // Completes the waiting ReadAsync only once enough bytes are queued to satisfy its
            // full count.
            var minimum = (int)completion.Task.AsyncState;
            if (minimum <= this.Length)
            {
                completion.TrySetResult(minimum);
            }
        }

        /// <summary>
        /// Asynchronously reads data from the buffered stream, waiting until enough bytes are available.
        /// </summary>
        /// <param name="buffer">The buffer that will contain the data read.</param>
        /// <param name="offset">The buffer offset.</param>
        /// <param name="count">The number of bytes to read.</param>
        /// <param name="cancellationToken">The token used to cancel the read.</param>
        /// <returns>The number of bytes read.</returns>
        /// <exception cref="System.ArgumentNullException">
        /// <c>buffer</c> is a null reference.
        /// </exception>
        /// <exception cref="System.ArgumentException">
        /// - <c>offset</c> is out of range.
        /// -or-
        /// - <c>count</c> is out of range.
        /// </exception>
        public override async Task<int> ReadAsync(byte[] buffer, int offset, int count, CancellationToken cancellationToken)
        {
            if (buffer is null)
            {
                throw new ArgumentNullException(nameof(buffer));
            }

            if (offset < 0)
            {
                throw new ArgumentException(nameof(offset));
            }

            if (count < 0)
            {
                throw new ArgumentException(nameof(count));
            }

            if (count > buffer.Length - offset)
            {
                throw new ArgumentException(nameof(count));
            }

            // Prevent a read request from fouling up a subsequent one.
            await m_semaphore.WaitAsync(cancellationToken);
            try
            {
                // Waits only when fewer bytes are queued than requested; otherwise the read
                // returns at once.
                if (count > this.Length)
                {
                    // The semaphore ensures that only one waiter replaces this task at a time.
                    var pending = new TaskCompletionSource<int>(count);
                    Interlocked.Exchange(ref m_pendingRead, pending);
                    if (count <= this.Length)
                    {
                        pending.TrySetResult(count);
                    }

                    using (cancellationToken.Register(() => pending.TrySetCanceled()))
                    {
                        await pending.Task;
                    }
                }

                return InternalRead(buffer, offset, count);
            }
            finally
            {
                m_semaphore.Release();
            }
        }
        #endregion

        /// <summary>
        /// Cancels any pending read operation.
        /// </summary>
        public void CancelPendingRead()
        {
            m_pendingRead.TrySetCanceled();
        }

        #region implementation
        /// <summary>
        /// Callers must hold the semaphore. The count is clamped to the bytes available, so a
        /// request larger than Length returns a shorter read.
        /// </summary>
        private int InternalRead(byte[] buffer, int offset, int count)
        {
            var actual = this.Length;
            if (count >= actual)
            {
                count = (int)actual;
            }

            var remaining = count;
            while (remaining > 0)
            {
                if (m_topBuffer is null)
                {
                    if (!m_buffers.TryDequeue(out m_topBuffer))
                    {
                        break;
                    }

                    m_topOffset = 0;
                }

                // Copies at most to the end of the current chunk, then moves to the next queued
                // chunk.
                var avail = m_topBuffer.Length - m_topOffset;
                var blockSize = remaining > avail ? avail : remaining;

                Buffer.BlockCopy(m_topBuffer, m_topOffset, buffer, offset, blockSize);

                m_topOffset += blockSize;
                offset += blockSize;
                remaining -= blockSize;

                if (m_topOffset == m_topBuffer.Length)
                {
                    m_topBuffer = null;
                }
            }

            // Subtracts and reports only what was copied. Length can differ from the queue, even
            // fall below zero, when Flush drops a chunk that a concurrent Write has queued but not
            // yet counted; the loop then stops early or copies nothing.
            count -= remaining;
            Interlocked.Add(ref m_length, -count);
            return count;
        }
        #endregion
    }
}
