/*
 * Adapts a TaskCompletionSource<int> to IAsyncResult so it can be attached to an Overlapped, where
 * DeviceIOControl's AsyncIOCallback recovers it and completes the task. The IAsyncResult members
 * read from the task, so they follow its state.
 */
using System;
using System.Threading;
using System.Threading.Tasks;

namespace Meltazo.Net.DeviceIO
{
    /// <summary>
    /// Async result wrapping a task completion source for overlapped IO.
    /// </summary>
    internal class TaskCompletionAsyncResult : IAsyncResult
    {
        #region Constructors

        public TaskCompletionAsyncResult(TaskCompletionSource<int> tcs)
        {
            m_tcs = tcs;
        }

        #endregion

        #region Public Methods

        public bool TrySetResult(int result)
        {
            // Like all three Try methods, this returns false once the task has already completed,
            // so only the first outcome sticks.
            return m_tcs.TrySetResult(result);
        }

        public bool TrySetCanceled()
        {
            return m_tcs.TrySetCanceled();
        }

        public bool TrySetException(Exception exception)
        {
            return m_tcs.TrySetException(exception);
        }

        #endregion

        #region Public Properties

        public virtual object AsyncState
        {
            // The task's AsyncState is the state object given when the TaskCompletionSource was
            // created.
            get { return ((IAsyncResult)m_tcs.Task).AsyncState; }
        }

        public virtual WaitHandle AsyncWaitHandle
        {
            get { return ((IAsyncResult)m_tcs.Task).AsyncWaitHandle; }
        }

        public virtual bool CompletedSynchronously
        {
            get { return ((IAsyncResult)m_tcs.Task).CompletedSynchronously; }
        }

        public virtual bool IsCompleted
        {
            get { return ((IAsyncResult)m_tcs.Task).IsCompleted; }
        }

        #endregion

        #region Private Properties

        private IAsyncResult AsyncResult
        {
            // Returns the wrapped task itself, viewed as IAsyncResult.
            get { return m_tcs.Task; }
        }

        #endregion

        #region Private Variables
        private TaskCompletionSource<int> m_tcs;
        #endregion
    }
}
