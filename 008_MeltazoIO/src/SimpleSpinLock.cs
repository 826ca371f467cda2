using System;
using System.Threading;

namespace Meltazo.IO
{
    /// <summary>
    /// A struct: copying it copies the lock state, so it must be used through a field or ref, never
    /// a copy.
    /// </summary>
    public struct SimpleSpinLock
    {
        private Int32 m_token;

        /// <summary>
        /// Acquires only if not contended
        /// </summary>
        public Boolean TryEnterOnce()
        {
            Int32 token = Thread.CurrentThread.ManagedThreadId;
            // Zero means free; the owner's managed thread id is stored so that Exit can check who
            // owns it.
            return Interlocked.CompareExchange(ref m_token, token, 0) == 0;
        }

        /// <summary>
        /// Acquires the lock
        /// </summary>
        public void Enter()
        {
            Int32 token = Thread.CurrentThread.ManagedThreadId;

            // wait until the token gets released or is available
            while (Interlocked.CompareExchange(ref m_token, token, 0) != 0)
                Thread.Sleep(0);
        }

        /// <summary>
        /// Releases the lock
        /// </summary>
        public void Exit()
        {
            // only reset if token is ours
            Int32 token = Thread.CurrentThread.ManagedThreadId;
            // Swaps back to zero only when this thread holds the lock; an Exit from any other
            // thread does nothing.
            Interlocked.CompareExchange(ref m_token, 0, token);
        }

        /// <summary>
        /// Test whether this lock is taken
        /// </summary>
        public Boolean IsHeld
        {
            get { return m_token != 0; }
        }
    }
}
