using System;
using System.Threading;

namespace Meltazo.IO
{
    /// <summary>
    /// Represents a callback and state for a callback to be sent synchronously to another thread.
    /// </summary>
    public class SendCallbackItem : CallbackItem, IDisposable
    {
        #region constructors

        /// <summary>
        /// Initializes a new instance of the Meltazo.IO.SendCallbackItem class.
        /// </summary>
        /// <param name="callback">
        /// The callback that should be executed synchronously in another thread.
        /// </param>
        /// <param name="state">
        /// The state that should be passed to the callback.
        /// </param>
        public SendCallbackItem(SendOrPostCallback callback, Object state)
            : base(callback, state)
        {
            m_waitHandle = new ManualResetEvent(false);
        }

        #endregion
        #region methods

        /// <summary>
        /// Executes the callback synchronously on another thread.
        /// </summary>
        /// <remarks>
        /// This method is expected to be called by another thread.
        /// </remarks>
        public override void Execute()
        {
            try
            {
                // Exceptions are caught and stored so the sending thread can rethrow or inspect
                // them after the wait.
                base.Execute();
            }
            catch (Exception exception)
            {
                m_exception = exception;
            }
            finally
            {
                // Set in finally so a waiter is always released, whether the callback returned or
                // threw.
                m_waitHandle.Set();
            }
        }

        /// <summary>
        /// Cancels the execution of the callback by raising an System.OperationCanceledException exception.
        /// </summary>
        /// <remarks>
        /// This method is expected to be called by another thread.
        /// </remarks>
        public override void Cancel()
        {
            // The exception is stored before the handle is set, so a waiter woken by the handle
            // always sees ExecutedWithException as true.
            m_exception = new CallbackItemCanceledException();
            m_waitHandle.Set();
        }

        /// <summary>
        /// Releases all resources used by this Meltazo.IO.SendCallbackItem.
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Releases the unmanaged resources used by this Meltazo.IO.SendCallbackItem
        /// and optionally releases the managed resources.
        /// </summary>
        /// <param name="disposing">
        /// Indicates whether this method should dispose managed resources as well.
        /// </param>
        protected virtual void Dispose(Boolean disposing)
        {
            if (disposing)
            {
                // Closing the handle while another thread still waits on it or calls Execute will
                // make that thread fail.
                m_waitHandle.Close();
            }
        }
        #endregion
        #region properties

        /// <summary>
        /// Gets the exception if the callback raised an exception.
        /// </summary>
        public Exception Exception
        {
            get { return m_exception; }
        }

        /// <summary>
        /// Gets a Boolean indicating whether the execution of the callback raised an exception.
        /// </summary>
        public Boolean ExecutedWithException
        {
            // True after Cancel too, because Cancel stores a cancellation exception.
            get { return m_exception != null; }
        }

        /// <summary>
        /// Gets the wait handle used to indicate the callback has finished executing.
        /// </summary>
        public WaitHandle ExecutionCompleteWaitHandle
        {
            get { return m_waitHandle; }
        }

        #endregion
        #region fields

        ManualResetEvent m_waitHandle;
        Exception m_exception;

        #endregion
    }
}
