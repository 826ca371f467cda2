using System;
using System.Threading;

namespace Meltazo.IO
{
    /// <summary>
    /// Implements the asynchronous programming model.
    /// </summary>
    public class AsyncResult : IAsyncResult, IDisposable
    {
        private object m_asyncState;
        /// <summary>
        /// Created lazily on the first request for AsyncWaitHandle, so callers that only use the
        /// callback never allocate an event.
        /// </summary>
        private ManualResetEvent m_asyncWaitHandle;
        private AsyncCallback m_asyncCallback;
        private int m_isCompleted;
        private int m_endInvokeCalled;
        private bool m_completedSynchronously;
        private Exception m_exception;

        /// <summary>
        /// Initializes a new instance of the <see cref="AsyncResult"/> class.
        /// </summary>
        /// <param name="asyncCallback">An <see cref="AsyncCallback"/> object.</param>
        /// <param name="asyncState">An object that contains state information.</param>
        public AsyncResult(AsyncCallback asyncCallback, object asyncState)
        {
            m_asyncCallback = asyncCallback;
            m_asyncState = asyncState;
        }

        /// <summary>
        /// Gets the exception associated with this <see cref="AsyncResult"/>.
        /// </summary>
        /// <value>The <see cref="Exception"/> associated with this <see cref="AsyncResult"/>.</value>
        public Exception Exception
        {
            get { return m_exception; }
        }

        /// <summary>
        /// Gets a flag indicating that <see cref="SetEndInvokeCalled"/> has been called.
        /// </summary>
        /// <value><c>true</c> iff <see cref="SetEndInvokeCalled"/> has been called; otherwise <c>false</c>.</value>
        public bool EndInvokeCalled
        {
            get { return m_endInvokeCalled == 1; }
        }

        /// <summary>
        /// Records the fact that EndInvoke has been called on this asynchronous operation.
        /// </summary>
        public void SetEndInvokeCalled()
        {
            // Makes a second EndInvoke on the same operation throw instead of passing silently.
            if (1 == Interlocked.CompareExchange(ref m_endInvokeCalled, 1, 0))
            {
                throw new InvalidOperationException(Properties.Resources.InvalidOperation_EndControlCalledMultiple);
            }
        }

        /// <summary>
        /// Completes this asynchronous operation and sets any event handles or callbacks.
        /// </summary>
        public void Complete()
        {
            // Make sure Complete is only called once...
            if (Interlocked.CompareExchange(ref m_isCompleted, 1, 0) != 0)
            {
                // Later calls, including Complete(Exception), are no-ops apart from overwriting
                // the stored exception.
                return;
            }

            // Signal that we are finished...
            try
            {
                lock (this)
                {
                    if (m_asyncWaitHandle is not null)
                    {
                        m_asyncWaitHandle.Set();
                    }
                }
            }
            catch (Exception e)
            {
               // A failure to signal is recorded only if no earlier exception was set, so the
               // operation's own error takes precedence.
               if (m_exception is null)
               {
                   m_exception = e;
               }
            }

            // Initiate callback...
            if (m_asyncCallback is not null)
            {
                // The callback runs on the thread pool, so it never runs on the thread that called
                // Complete.
                ThreadPool.QueueUserWorkItem((state) => m_asyncCallback.Invoke(this));
            }
        }

        /// <summary>
        /// Completes this asynchronous operation and sets any event handles or callbacks.
        /// </summary>
        /// <param name="e">The <see cref="Exception"/> associated with this asynchronous operation.</param>
        public void Complete(Exception e)
        {
            // Set before completing so a waiter woken by Complete already sees the exception.
            m_exception = e;
            Complete();
        }
        #region IAsyncResult Members

        /// <override />
        public object AsyncState
        {
            get { return m_asyncState; }
        }

        /// <override />
        public WaitHandle AsyncWaitHandle
        {
            get
            {
                if (m_asyncWaitHandle is null)
                {
                    // double check...
                    lock (this)
                    {
                        if (m_asyncWaitHandle is null)
                        {
                            // Created already signalled if completion happened before the handle
                            // was first requested, so a late waiter does not block.
                            m_asyncWaitHandle = new ManualResetEvent(this.IsCompleted);
                        }
                    }
                }

                return m_asyncWaitHandle;
            }
        }

        /// <override />
        public bool CompletedSynchronously
        {
            get { return m_completedSynchronously; }
            set { m_completedSynchronously = value; }
        }

        /// <override />
        public bool IsCompleted
        {
            // A compare-exchange of 1 with 1 never changes the value; it serves as an atomic read.
            get { return (1 == Interlocked.CompareExchange(ref m_isCompleted, 1, 1)); }
        }

        #endregion

        #region IDisposable Members

        /// <summary>
        /// Releases the resources associated with this asynchronous operation.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }
        #endregion

        #region Methods

        private void Dispose(bool disposing)
        {
            if (disposing && (m_asyncWaitHandle is not null))
            {
                m_asyncWaitHandle.Close();
            }
        }
        #endregion
    }
}
