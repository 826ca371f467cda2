namespace Meltazo.IO.Usb
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;
    using System.Runtime.InteropServices;
    using System.Threading;


    /// <summary>Reads asynchronously from an <see cref="EndpointReader"/> on its own thread.</summary>
    [SuppressMessage("Microsoft.Naming", "CA1716:IdentifiersShouldNotMatchKeywords", MessageId="End", Justification="This is intended")]
    [SuppressMessage("Microsoft.Usage", "CA1816:CallGCSuppressFinalizeCorrectly", Justification="Dispose(false) calls another method, which synchronizes the thread. Calling GC.SuppressFinalize is not appropriate.")]
    public class AsyncEndpointReader : IDisposable
    {
        #region construction/destruction
        /// <summary>
        /// Initializes a new instance of the <see cref="AsyncEndpointReader"/> class.
        /// The <see cref="EndpointReader"/> will be owned by this instance,
        /// which will call <see cref="IDisposable.Dispose"/> when it is disposed.
        /// </summary>
        /// <param name="endpoint">The <see cref="EndpointReader"/> to read from.</param>
        /// <param name="numberOfBuffers">The number of read buffers.  That number of buffers
        /// is allocated on construction and lives until the owning
        /// <see cref="AsyncEndpointReader"/> is disposed.
        /// </param>
        /// <param name="bufferSize">The size of each read buffer.</param>
        /// <overloads>
        /// <summary>Initializes a new instance of the <see cref="AsyncEndpointReader"/> class.</summary>
        /// </overloads>
        public AsyncEndpointReader(EndpointReader endpoint, int numberOfBuffers, int bufferSize)
        {
            // Both checks run before Initialize, so a bad count or size throws before any event or
            // buffer is allocated. Zero buffers would leave the pending queue empty, and the Peek
            // in Service would then throw.
            if (numberOfBuffers <= 0)
                throw new ArgumentOutOfRangeException("numberOfBuffers");

            if (bufferSize <= 0)
                throw new ArgumentOutOfRangeException("bufferSize");

            Initialize(endpoint, numberOfBuffers, bufferSize);
        }


        /// <summary>
        /// Initializes a new instance of the <see cref="AsyncEndpointReader"/> class using
        /// an endpoint address (and a pipe name).
        /// </summary>
        /// <param name="path">The device path.</param>
        /// <param name="address">The endpoint address.  This value shall have its direction
        /// bit set to indicate an IN endpoint.</param>
        /// <param name="numberOfBuffers">The number of read buffers.  That number of buffers
        /// is allocated on construction and lives until this
        /// <see cref="AsyncEndpointReader"/> instance is disposed.
        /// </param>
        /// <param name="bufferSize">The size of each read buffer.</param>
        /// <overloads>
        /// <summary>Initializes a new instance of the <see cref="AsyncEndpointReader"/> class.</summary>
        /// </overloads>
        /// <remarks>
        /// <para>For information about the endpoint address and other endpoint descriptor fields, see the
        /// <b>USB Specification version 2.0</b>.</para>
        /// <para>You cannot specify both a pipe name and an endpoint address in the path.</para>
        /// </remarks>
        public AsyncEndpointReader(string path, int address, int numberOfBuffers, int bufferSize)
        {
            // These checks also run before the EndpointReader below is built, so a rejected count
            // or size never opens the device path.
            if (numberOfBuffers <= 0)
                throw new System.ArgumentOutOfRangeException("numberOfBuffers");

            if (bufferSize <= 0)
                throw new System.ArgumentOutOfRangeException("bufferSize");

            // This instance owns the reader created here and disposes it in ReleaseResources, as
            // it does with one passed to the other constructor.
            Initialize(new EndpointReader(path, address), numberOfBuffers, bufferSize);
        }


        /// <summary>
        /// Blocks until the reader thread has stopped, then releases the endpoint and the wake event.
        /// Calling this method will abort any outstanding reads.
        /// </summary>
        [SuppressMessage("Reliability", "CA2002:DoNotLockOnObjectsWithWeakIdentity", Justification="Reader thread doesn't lock on m_wakeThreadEvent.")]
        private void ReleaseResources()
        {
            // If asynchronous read still outstanding, we need to abort it: StopReading does that.
            if (m_thread != null)
                StopReading();

            // StopReading has already joined the worker, or this runs on the worker after its final
            // ClearPending, so the endpoint and event below can be released without that thread
            // still using them. The final ClearPending on the worker
            // calls AbortPipe and EndRead on the endpoint, and Abort sets the event. Nulling each
            // field makes a second Dispose skip every step.
            m_thread = null;

            // If endpoint is still open, close it now
            if (m_endpoint != null)
                m_endpoint.Dispose();

            m_endpoint = null;

            // If event is still open, close it now
            if (m_wakeThreadEvent != null)
                ((IDisposable)m_wakeThreadEvent).Dispose();

            m_wakeThreadEvent = null;
        }
        #endregion


        #region public interface
        /// <summary>Begins reading from the endpoint on a separate thread.</summary>
        /// <param name="transferComplete">
        /// A <see cref="TransferCompleteCallback"/> delegate that references a method called when the
        /// <see cref="EndpointReader"/> has finished a read operation.  Since this indicates completion of an I/O
        /// transfer, the <see cref="TransferCompleteCallback"/> can be used to process the stream of data while
        /// allowing the <see cref="AsyncEndpointReader"/> to make an immediate transition to the next read sequence.
        /// </param>
        /// <param name="readComplete">An <see cref="AsyncCallback"/> delegate that references
        /// a method called when <see cref="EndpointReader"/> is deactivated (<see cref="Deactivated"/>).
        /// This callback signals the entire operation has completed.
        /// </param>
        /// <param name="state">A user-supplied object that will be passed to the callbacks.
        /// </param>
        /// <returns>An <see cref="IAsyncResult"/> that represents this begin operation.  The IAsyncResult.State
        /// property is set to the <paramref name="state"/> value.</returns>
        /// <exception cref="InvalidOperationException">BeginRead has been called previously.</exception>
        /// <seealso cref="BeginRead"/>
        /// <seealso cref="EndRead"/>
        public IAsyncResult BeginRead(TransferCompleteCallback transferComplete, AsyncCallback readComplete, object state)
        {
            // m_asyncResult is never reset, so BeginRead can succeed only once per instance, even
            // after EndRead.
            if (m_asyncResult != null)
                throw new InvalidOperationException();

            m_asyncResult = new EndpointReaderAsyncResult(transferComplete, readComplete, state);
            // Initialize leaves the reader deactivated. The flag must be cleared before Start, or
            // the service loop would exit at once.
            m_deactivated = false;
            m_thread = new Thread(ServiceMain);
            // Abort signals the wake event only when it moves this flag from Disabled to Enabled,
            // so the flag must start Disabled.
            m_abortRequested = (int)EnabledDisabled.Disabled;

            m_thread.Priority = ThreadPriority.AboveNormal;
            m_thread.Start();

            return m_asyncResult;
        }


        /// <summary>Handles completion of an asynchronous read operation initiated by <see cref="BeginRead"/>.</summary>
        /// <param name="asyncResult">The <see cref="IAsyncResult"/> representing this asynchronous read operation, as returned by
        /// <see cref="BeginRead"/>.
        /// </param>
        /// <remarks>This method aborts the reads and blocks until the reader thread has stopped.
        /// </remarks>
        /// <seealso cref="BeginRead"/>
        /// <exception cref="InvalidOperationException">
        /// The <paramref name="asyncResult"/> was not returned by <see cref="BeginRead"/>.</exception>
        public void EndRead(IAsyncResult asyncResult)
        {
            EndpointReaderAsyncResult readerAsyncResult = asyncResult as EndpointReaderAsyncResult;

            // Only the exact object returned by BeginRead passes this check. A foreign
            // IAsyncResult, or one of another type (cast to null), throws.
            if (readerAsyncResult != m_asyncResult)
                throw new InvalidOperationException();

            // Unless called on the worker, StopReading joins it. By the time it returns, ServiceMain
            // has stored any exception and the readComplete callback has run on the worker thread.
            StopReading();

            // Errors raised on the reader thread reach the caller only here. Any exception type
            // that escaped Service can be rethrown.
            if (readerAsyncResult.Exception != null)
                throw readerAsyncResult.Exception;
        }


        /// <summary>Gets an <see cref="EndpointReader"/> object
        /// that represents this <see cref="AsyncEndpointReader"/>'s endpoint.</summary>
        /// <value>The <see cref="EndpointReader"/> object used by this <see cref="AsyncEndpointReader"/>.</value>
        public EndpointReader Endpoint
        {
            get { return m_endpoint; }
        }


        /// <summary>
        /// Gets a boolean value indicating whether this <see cref="AsyncEndpointReader"/> instance has been
        /// deactivated (fully-stopped).
        /// </summary>
        /// <value>
        /// <see langword="true"/> if this reader is fully stopped (deactivated); otherwise, <see langword="false"/>.
        /// </value>
        public bool Deactivated
        {
            [return: MarshalAs(UnmanagedType.U1)]
            get { return m_deactivated; }
        }


        /// <summary>The number of times <see cref="AsyncEndpointReader"/> detected I/O errors and performed recovery.</summary>
        /// <value>The number of detected errors.</value>
        public int DetectedErrors
        {
            get { return m_detectedErrors; }
        }


        /// <summary>
        /// Requests that the reader thread stop reading.
        /// </summary>
        public virtual void Abort()
        {
            // The exchange makes one wake signal per request. Later calls see Enabled and do
            // nothing until the worker handles the abort and resets the flag.
            if (Interlocked.Exchange(ref m_abortRequested, (int)EnabledDisabled.Enabled) == (int)EnabledDisabled.Disabled)
                m_wakeThreadEvent.Set();
        }
        #endregion


        #region protected overrides
        /// <summary>Executes on the collaborative thread: continuously initiates reads while doing some housekeeping.
        /// </summary>
        /// <seealso cref="InitiateAbort"/>
        [SuppressMessage("Microsoft.Reliability", "CA2000:DisposeObjectsBeforeLosingScope", Justification="Read operations are deactivated on leaving this function.")]
        protected virtual void Service()
        {
            byte[] userBuffer = null;
            IAsyncResult asyncResult = null;
            int bytesRead;
            WaitHandle[] waitHandles = null;
            UsbIOException lastException = null;

            try
            {
                // Service depends on the queue and buffers that Initialize allocates.
                if (m_pending == null || m_bufferList == null)
                    throw new InvalidOperationException();

                // The queue must hold only the reads submitted below, so that Peek sees the first
                // of them.
                m_pending.Clear();

                // Begin the pipeline.
                SubmitBuffers();

                // Since we want the read operations to be contiguous, we only wait on the first read
                // operation among those pending.  Similar to the way a read queue works.
                asyncResult = m_pending.Peek();

                // waitHandles[0] for command/stop
                // waitHandles[1] for data-ready
                waitHandles = new WaitHandle[2];
                waitHandles[0] = m_wakeThreadEvent;
                // Only the oldest pending read is waited on. Later buffers are handled only when
                // they reach the head of the queue, so callbacks always see data in submission
                // order.
                waitHandles[1] = asyncResult.AsyncWaitHandle;
                // The error count restarts at zero for each run of the service loop.
                m_detectedErrors = 0;

                while (!m_deactivated)
                {
                    int index;

                    // A timeout (100 ms) or a wake on index 0 skips the read branch and goes
                    // straight to the abort check.
                    index = WaitHandle.WaitAny(waitHandles, Timeout, false);

                    // Index 1: Read operation completed.
                    if (index == 1 && !m_deactivated)
                    {
                        // Assume that the state is the user buffer.
                        userBuffer = asyncResult.AsyncState as byte[];

                        // Get the data that has been read by the hardware.
                        m_pending.Dequeue();

                        try
                        {
                            // A UsbIOException from EndRead is handled below. The callback's
                            // return value then decides shutdown: true sets m_deactivated, ends
                            // the loop and stops resubmission.
                            bytesRead = m_endpoint.EndRead(asyncResult);

                            // Client can now copy the data to another buffer, since the
                            // EndpointReader object is no longer using this buffer.
                            m_deactivated = m_asyncResult.OnTransferComplete(userBuffer, bytesRead);

                            // Recycle this EndpointReader buffer ASAP -- Reuse.
                            if (!m_deactivated)
                            {
                                // The finished buffer goes back at the tail, so the number of
                                // outstanding reads stays equal to the number of buffers. The
                                // buffer itself is the state, which is how the completion finds it
                                // again through AsyncState.
                                asyncResult = m_endpoint.BeginRead(userBuffer, 0, userBuffer.Length, null, userBuffer);
                                m_pending.Enqueue(asyncResult);
                            }
                        }
                        // After recovering from a recoverable error,
                        // we must get user code to process the incoming data.
                        catch (UsbIOException error)
                        {
                            // Only errors that IsRecoverableError accepts are handled here. Any
                            // other error leaves Service, is stored by ServiceMain and is rethrown
                            // from EndRead.
                            lastException = error;
                            if (!IsRecoverableError(lastException.Error))
                                throw;

                            ++m_detectedErrors;
                            // ClearPending aborts the pipe and ends every other outstanding read.
                            // Data those buffers already received is never passed to the callback;
                            // the pipeline is restarted from empty below.
                            ClearPending();
                            // Bytes that reached the buffer before the error are kept, and the
                            // synchronous read fills the rest. With a 512-byte buffer and 200
                            // bytes transferred, it reads up to 312 bytes at offset 200. It can
                            // return fewer, and the callback then gets the smaller total.
                            bytesRead = lastException.BytesTransferred;

                            // Read the remainder of the buffer synchronously.
                            bytesRead += m_endpoint.Read(userBuffer, bytesRead, userBuffer.Length - bytesRead);

                            // The joined data is delivered as one transfer. SubmitBuffers then
                            // queues every buffer again, this one included.
                            m_deactivated = m_asyncResult.OnTransferComplete(userBuffer, bytesRead);

                            // Begin new read requests if not shutting down.
                            if (!m_deactivated)
                                SubmitBuffers();
                        }

                        // The old wait handle belongs to a dequeued read, so it must be replaced
                        // by the new head's handle. When deactivated, there is nothing left to
                        // wait on.
                        if (!m_deactivated)
                        {
                            // Wait on the next pending read.
                            asyncResult = m_pending.Peek();
                            waitHandles[1] = asyncResult.AsyncWaitHandle;
                        }
                    }

                    // Asynchronous abort status
                    if (m_abortRequested != (int)EnabledDisabled.Disabled && !m_deactivated)
                    {
                        // The base InitiateAbort ends the loop by setting m_deactivated, and the
                        // finally block cancels the reads still queued. Resetting the flag lets a
                        // later Abort signal the event again.
                        InitiateAbort();
                        m_abortRequested = (int)EnabledDisabled.Disabled;
                    }
                }
            }
            finally
            {
                // This runs on normal exit and on exceptions, so no read is left outstanding on
                // the pipe. Any exception ClearPending throws here replaces one already
                // propagating.
                ClearPending();
            }
        }


        /// <summary>
        /// Initiates a reader endpoint abort.
        /// This function is kept in the code exclusively to provide a point of overriding for derived
        /// classes of specialized endpoints.
        /// </summary>
        /// <seealso cref="Abort"/>
        /// <seealso cref="Service"/>
        protected virtual void InitiateAbort()
        {
            // An override must still end the loop, for example by setting m_deactivated. Otherwise
            // Service keeps reading after the abort.
            m_deactivated = true;
        }


        /// <summary>Executes on the worker thread when the thread procedure exits.  This invokes the user callback.</summary>
        protected virtual void OnThreadExit()
        {
            // Deactivated must read true before the readComplete callback runs.
            m_deactivated = true;
            // This callback runs on the worker thread on every exit path. Any exception from
            // Service has been stored before it runs.
            m_asyncResult.CallUserCallback();
        }
        #endregion


        #region utility
        /// <summary>Stops the asynchronous reading procedure.  Invoked by EndRead.</summary>
        [SuppressMessage("Microsoft.Reliability", "CA2002:DoNotLockOnObjectsWithWeakIdentity", Justification = "Reader thread does not lock on m_thread.")]
        [SuppressMessage("Microsoft.Usage", "CA2201:DoNotRaiseReservedExceptionTypes", Justification = "Exception being thrown is deemed to be appropriate in this situation.")]
        protected virtual void StopReading()
        {
            // This method is marked as protected to prevent direct (external) interface to it;
            // therefore, restricting reader thread initiation and shutdown to Begin/EndRead.

            // Must alert our worker thread (m_wakeThreadEvent) before waiting for it lest our operation hangs.
            if (m_thread != null && m_thread.ThreadState != ThreadState.Stopped && m_thread != Thread.CurrentThread)
            {
                // Setting the wake event makes WaitAny return at once instead of after the
                // timeout. Join then waits until OnThreadExit has finished.
                this.Abort();
                m_thread.Join();
            }
        }


        /// <summary>
        /// Thread procedure.  Runs the service loop and records any exception it throws.
        /// </summary>
        private void ServiceMain()
        {
            Exception exception = null;

            try
            {
                Service();
            }
            catch (Exception error)
            {
                exception = error;
                // Stored before the finally block runs OnThreadExit, so the readComplete callback
                // can already see the failure and EndRead can rethrow it.
                m_asyncResult.Exception = exception;
            }
            finally
            {
                OnThreadExit();
            }
        }


        /// <summary>
        /// Initializes this instance to ensure consistent state for each
        /// constructor.
        /// </summary>
        /// <param name="endpoint">The endpoint.</param>
        /// <param name="numberOfBuffers">The number of buffers.</param>
        /// <param name="bufferSize">Size of the buffer.</param>
        [SuppressMessage("Microsoft.Reliability", "CA2000:DisposeObjectsBeforeLosingScope", Justification = "Caller must manage the allocated buffers.")]
        private void Initialize(EndpointReader endpoint, int numberOfBuffers, int bufferSize)
        {
            int index;
            byte[] buffer = null;

            // Match and dispose of resources for every constructor.
            m_deactivated = true;
            // Deactivated reads true until BeginRead. The event is auto-reset: each Set wakes
            // WaitAny once, so a handled abort does not keep waking the loop.
            m_wakeThreadEvent = new AutoResetEvent(false);
            m_endpoint = endpoint;

            // Preallocate queues according to the preset number of buffers.
            m_pending = new Queue<IAsyncResult>(numberOfBuffers);
            // The buffers are allocated once and reused for every read until disposal. For
            // example, 4 buffers of 4096 bytes hold 16384 bytes for the life of the instance.
            m_bufferList = new List<byte[]>(numberOfBuffers);

            for (index = 0; index < numberOfBuffers; ++index)
            {
                buffer = new byte[bufferSize];
                m_bufferList.Add(buffer);
            }
        }


        /// <summary>
        /// Clears all pending operations.  This method aborts the pending
        /// read operations at a pipe level, and finalizes asynchronous
        /// operations.
        /// </summary>
        private void ClearPending()
        {
            UsbIOException exception = null;
            IAsyncResult asyncResult = null;

            // Remove and cancel all remaining queued buffers to recover exactly all submitted buffers.
            // We have to cancel the active IO operation and not just let it dangle.
            if (m_pending.Count > 0)
            {
                // Using the endpoint's hardware endpoint abort method is a convenient way to cancel multiple
                // pending read operations.
                m_endpoint.AbortPipe();

                // After AbortPipe, every queued read is ended exactly once. Any error other than
                // Canceled stops the drain and propagates, leaving the remaining reads queued.
                while (m_pending.Count > 0)
                {
                    asyncResult = m_pending.Dequeue();

                    try
                    {
                        m_endpoint.EndRead(asyncResult);
                    }
                    catch (UsbIOException error)
                    {
                        exception = error;

                        // UsbIOError.Canceled is the only error permitted to pass silently.
                        if (exception.Error != UsbIOError.Canceled)
                            throw;
                    }
                }
            }
        }


        /// <summary>
        /// Submits pre-allocated buffers to the reading device.  The number
        /// of buffers submitted is equal to that of the array count (of earlier preset values).
        /// Afterward, the buffers submitted are pending.
        /// </summary>
        private void SubmitBuffers()
        {
            int index;
            byte[] data = null;
            IAsyncResult asyncResult = null;

            // The queue order matches the list order, and the service loop waits in that order. If
            // BeginRead throws part way, the reads already queued remain for ClearPending.
            for (index = 0; index < m_bufferList.Count; ++index)
            {
                data = m_bufferList[index];
                asyncResult = m_endpoint.BeginRead(data, 0, data.Length, null, data);

                m_pending.Enqueue(asyncResult);
            }
        }


        /// <summary>Determines whether the specified error allows the <see cref="AsyncEndpointReader"/> to continue reads.</summary>
        /// <param name="error">The error encountered during an asynchronous endpoint read.</param>
        /// <returns>
        /// <see langword="true"/> if reads may continue; otherwise, <see langword="false"/>.
        /// </returns>
        /// <remarks>
        /// This method tests the specified error against a number of recoverable errors.
        /// </remarks>
        [return: MarshalAs(UnmanagedType.U1)]
        private static bool IsRecoverableError(UsbIOError error)
        {
            // Only XactError lets Service restart the pipeline. Every other error ends the reader
            // thread.
            return error == UsbIOError.XactError;
        }
        #endregion


        #region overrides
        /// <summary>
        /// Releases unmanaged and - optionally- managed resources
        /// </summary>
        /// <param name="disposing">
        /// <c>true</c> to release both managed and unmanaged resources; <c>false</c>
        /// to release only unmanaged resources.
        /// </param>
        protected virtual void Dispose([MarshalAs(UnmanagedType.U1)] bool disposing)
        {
            // Only the disposing path stops the thread and releases the endpoint and the event.
            if (disposing)
            {
                ReleaseResources();
            }
        }
        #endregion


        #region IDisposeable Members
        /// <summary>
        /// Releases all resource used by this object.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion


        #region attributes
        /// <summary>Stores the pending read operations in a queue.</summary>
        private Queue<IAsyncResult> m_pending;

        /// <summary>The buffers that are submitted upon entering the service loop.  The number is that requested in the constructor.</summary>
        private List<byte[]> m_bufferList;

        /// <summary>
        /// The worker thread which continuously produces read operations until an abort is received via the
        /// m_wakeThreadEvent event.
        /// </summary>
        private Thread m_thread;

        /// <summary>Provides read functionality.</summary>
        private EndpointReader m_endpoint;

        /// <summary>Wake a sleeping thread stuck in WaitAny so it can check for an abort request.</summary>
        private AutoResetEvent m_wakeThreadEvent;

        /// <summary>Used to monitor the stability and performance of the underlying driver, PDD and board.</summary>
        private int m_detectedErrors;

        /// <summary>Tracks whether user has requested a shutdown.  It is read by the worker thread, written by the UI thread.</summary>
        private int m_abortRequested;

        /// <summary>Flags when the reader thread has exited.</summary>
        private volatile bool m_deactivated;

        /// <summary>Stores the asynchronous result of the most recent BeginRead call.</summary>
        private EndpointReaderAsyncResult m_asyncResult;
        #endregion


        #region constants
        /// <summary>
        /// Maximum time, in milliseconds, to block while waiting for a pending IO operation to complete
        /// before checking for an abort request.
        /// </summary>
        private static int Timeout = 100;
        #endregion
    }
}
