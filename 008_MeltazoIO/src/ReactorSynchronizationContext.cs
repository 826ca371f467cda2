/*
 * Queues callbacks for the reactor thread. Post enqueues and returns. Send runs the callback
 * inline on the reactor thread; on any other thread it enqueues the callback and blocks until it
 * has run or the context is disabled, then rethrows any exception it raised. The reactor drains
 * the queue through SendOrPostCallbackHandler, one item per call, whenever the queue's wait handle
 * is signalled.
 */
using System;
using System.Threading;
namespace Meltazo.IO
{
    internal class ReactorSynchronizationContext : SynchronizationContext, IDisposable
    {
        public ReactorSynchronizationContext()
        {
            m_cancelAll = new ManualResetEvent(false);
            m_queue = new SafeQueue<CallbackItem>();
        }

        public WaitHandle WaitHandle
        {
            get
            {
                return m_queue.WaitHandle;
            }
        }

        public bool Enabled
        {
            get
            {
                // Polls without blocking: the context counts as enabled while the cancel event is
                // unset, which is its state from construction.
                return !m_cancelAll.WaitOne(0);
            }
            set
            {
                if (value)
                {
                    m_cancelAll.Reset();
                }
                else
                {
                    m_cancelAll.Set();
                }
            }
        }

        public void SendOrPostCallbackHandler(object state)
        {
            CallbackItem item = m_queue.Dequeue();
            if (item!= null)
            {
                item.Execute();
            }
        }

        public override void Post(SendOrPostCallback d, object state)
        {
            PostCallbackItem item = new PostCallbackItem(d, state);
            m_queue.Enqueue(item);
        }

        public override void Send(SendOrPostCallback d, object state)
        {
            // Runs inline on its own thread, since queuing and waiting there would block the only
            // thread that drains the queue.
            if (SynchronizationContext.Current == this)
            {
                d(state);
            }
            else
            {
                using (SendCallbackItem item = new SendCallbackItem(d, state))
                {
                    m_queue.Enqueue(item);
                    WaitHandle[] handles = new WaitHandle[] { m_cancelAll, item.ExecutionCompleteWaitHandle };
                    // Index 0 means the cancel event was signalled and the item may never run;
                    // WaitAny reports the lowest signalled index, so cancellation wins even if
                    // completion happened at the same moment.
                    if (WaitHandle.WaitAny(handles) != 1)
                    {
                        throw new ThreadStateException();
                    }

                    if (item.ExecutedWithException)
                    {
                        throw item.Exception; 
                    }
                }
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        private void Dispose(bool disposing)
        {
            if (Interlocked.Exchange(ref m_disposed, 1) == 1)
            {
                return;
            }

            if (disposing)
            { 
                m_queue.Dispose();
            }
        }

        private int m_disposed;
        private ManualResetEvent m_cancelAll;
        private SafeQueue<CallbackItem> m_queue;
    }
}
