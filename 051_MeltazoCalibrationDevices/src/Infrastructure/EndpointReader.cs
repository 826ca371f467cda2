using System;
using System.Threading;
using System.Threading.Tasks;
using System.Collections.Generic;
using Meltazo.IO.Usb;
using System.IO;

namespace Meltazo.Calibration.Devices.Infrastructure
{
    /// <summary>
    /// This class abstracts reading from a USB endpoint into a common pipeline.
    /// The present use case is that the object provides a pipeline of async reads,
    /// so the backend can keep pushing data until a terminating event. There is no
    /// faster mechanism. Buffers are allocated when reading starts and then reused,
    /// therefore there are relativley few dynamic allocations.
    /// </summary>
    public class EndpointReader : IDisposable
    {
        /// <summary>
        /// Every read buffer is this size, fixed at construction and reused for the life of one
        /// reading session.
        /// </summary>
        private readonly int MaximumTransferSize;        
        private IReadPipe m_endpoint;
        private List<Task<int>> m_pending;
        private List<byte[]> m_buffers;
        private CancellationTokenSource m_cts;

        private Action<byte[], int, int> m_transferComplete;

        /// <summary>
        /// Set to 1 by StartReading through Interlocked.Exchange; a second concurrent start throws.
        /// </summary>
        private int m_isBusy;        
        private int m_disposed;

        /// <summary>
        /// numberOfBuffers only sets list capacity, and SubmitBuffers later creates that many
        /// reads, so zero gives an empty ring that ServiceReads cannot index.
        /// </summary>
        public EndpointReader(IReadPipe endpoint, int maxTransferSize, int numberOfBuffers)
        {
            if (endpoint == null)
            {
                throw new ArgumentNullException("endpoint");
            }

            if (maxTransferSize <= 0)
            {
                throw new ArgumentOutOfRangeException("maxTransferSize");
            }

            this.MaximumTransferSize = maxTransferSize;
            this.m_endpoint = endpoint;
            this.m_pending = new List<Task<int>>(numberOfBuffers);
            this.m_buffers = new List<byte[]>(numberOfBuffers);
        }
        public async Task StartReading(Action<byte[], int, int> transferComplete)
        {
            // The atomic exchange lets only one caller start reading; it is never reset here, so
            // one instance reads only once.
            if (Interlocked.Exchange(ref this.m_isBusy, 1) == 1)
            {
                throw new InvalidOperationException();
            }

            this.m_cts = new CancellationTokenSource();
            this.m_transferComplete = transferComplete;
            // Bind and reset come before any read is queued, so stale data from an earlier session
            // is not delivered.
            m_endpoint.Bind();
            m_endpoint.ResetPipe();
            SubmitBuffers(m_cts.Token);

            await Service(m_cts.Token).ConfigureAwaitWithDefault();
        }

        public int EndpointAddress
        {
            get { return m_endpoint.EndpointAddress; }
        }

        /// <summary>
        /// The finally block runs on every exit, including cancellation, so the pipe is always
        /// aborted and the endpoint released.
        /// </summary>
        private async Task Service(CancellationToken token)
        {
            try
            {
                // Note: this function is different to other places in the code which use StartNew
                // here we need to ensure that the inner function starts asynchronously.
                // The reasoning is that the AbortPipe must occur on a different thread to the
                // pending reads.
                await Task.Factory.StartNew(async () =>
                {
                    await ServiceReads(token).ConfigureAwaitWithDefault();
                    return;
                }, token, TaskCreationOptions.LongRunning, TaskScheduler.Default).Unwrap().ConfigureAwaitWithDefault();
            }
            finally
            {
                // Abort first so reads still outstanding complete, then wait for them, then
                // dispose the endpoint and token source.
                SafeAbortPipe();
                SafeAwaitPendingReads();
                TidyUp();
            }            
        }

        /// <summary>
        /// Services the buffers in ring order: waits on each slot in turn, hands its data on, and
        /// requeues the same buffer so submission order is kept.
        /// </summary>
        private async Task ServiceReads(CancellationToken token)
        {
            int index = 0;

            while (true)
            {
                var pending = m_pending[index];
                var readBuffer = m_buffers[index];
                        
                // A cancelled or failed read throws here, which ends the loop and passes to the
                // cleanup in Service.
                int count = await pending.ConfigureAwait(false);

                m_transferComplete(readBuffer, 0, count);

                // reuse readBuffer
                this.m_pending[index] = m_endpoint.ReadAsync(readBuffer, 0, readBuffer.Length, token);

                // Wraps around, for example with 4 buffers the slots go 0,1,2,3,0.
                if (++index == m_pending.Count)
                {
                    index = 0;
                }

                // not dealing with OperationCanceledException because finally block still has to operate.
            }
        }

        private void SubmitBuffers(CancellationToken token)
        {
            m_pending.Clear();
            m_buffers.Clear();

            // Uses Capacity, not Count, because both lists were just cleared; Capacity holds the
            // numberOfBuffers given to the constructor.
            for (int i = 0; i < m_buffers.Capacity; i++)
            {                
                byte[] buffer = new byte[this.MaximumTransferSize];
                m_buffers.Add(buffer); 
                var pendingRead = m_endpoint.ReadAsync(buffer, 0, buffer.Length, token);
                m_pending.Add(pendingRead);
            }
        }

        private void SafeAbortPipe()
        {
            try
            {
                // An IOException from abort also skips Unbind.
                m_endpoint.AbortPipe();
                m_endpoint.Unbind();
            }
            catch (IOException)
            {
            }
        }

        private void SafeAwaitPendingReads()
        {
            try
            {
                // Waits at most one second so a read that never completes cannot block cleanup;
                // read faults are swallowed.
                Task.WhenAll(m_pending).Wait(1000);
            }
            catch(AggregateException)
            {
            }
        }

        private void TidyUp()
        {
            if (m_endpoint as IDisposable != null)
            {
                IDisposable d = m_endpoint as IDisposable;
                d.Dispose();
            }
            m_cts.Dispose();
            m_cts = null;
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
        protected virtual void Dispose(bool disposing)
        {
            // Makes Dispose idempotent and safe to call from several threads.
            if (Interlocked.Exchange(ref this.m_disposed, 1) == 1)
            {
                // already disposed
                return;
            }

            if (disposing)
            {
                if (m_cts != null)
                {
                    // Cancelling ends the service loop, which does the real cleanup; the token
                    // source is disposed there, not here.
                    m_cts.Cancel();
                }
            }

            // Finalisation bypasses the management of the cancellation token
        }       
    }
}
