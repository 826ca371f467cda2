using System;
using System.Threading;

namespace Meltazo.IO
{
    /// <summary>
    /// The state of one overlapped read, write or control request of a DeviceStream; the
    /// completion callback fills it in.
    /// </summary>
    internal sealed unsafe class DeviceStreamAsyncResult : IAsyncResult
    {
        internal AsyncCallback _userCallback;
        internal object _userStateObject;
        internal ManualResetEvent _waitHandle;
        internal NativeOverlapped* _overlapped;
        internal int _EndXxxCalled;
        internal int _errorCode;
        internal int _numBytes;
        internal bool _isWrite;
        internal volatile bool _isComplete;
        internal bool _completedSynchronously;

        public object AsyncState
        {
            get { return _userStateObject; }
        }

        public WaitHandle AsyncWaitHandle
        {
            get { return _waitHandle; }
        }

        public bool CompletedSynchronously
        {
            get { return _completedSynchronously; }
        }

        public bool IsCompleted
        {
            get { return _isComplete; }
        }

        /// <summary>
        /// Completes a request that ended at once (a broken pipe reads as end of data): marks it
        /// done, releases the waiter and runs the user's callback on the thread pool.
        /// </summary>
        internal void CallUserCallback()
        {
            _completedSynchronously = true;
            _isComplete = true;
            if (_waitHandle != null)
            {
                _waitHandle.Set();
            }

            AsyncCallback callback = _userCallback;
            if (callback != null)
            {
                ThreadPool.QueueUserWorkItem(state => callback((IAsyncResult)state), this);
            }
        }
    }
}
