/*
 * Runs one worker thread that blocks in WaitHandle.WaitAny over a table of wait handles and calls
 * the callback registered for whichever one is signalled. The table always holds the stop event
 * and the queue handle of a ReactorSynchronizationContext. AddHandler and RemoveHandler hand their
 * change to the context's Send, which blocks the caller until the loop has run it, so the table
 * and m_handles change only on the worker thread. An exception that ends the loop is reported
 * through the static ThreadException event. ReactorSingleton shares one Reactor but does not start
 * its loop.
 */
using System;
using System.Threading;
using System.Collections.Generic;

namespace Meltazo.IO
{
    public static class ReactorSingleton
    {
        static Reactor m_reactor;

        /// <summary>
        /// The static constructor runs once, so every caller shares the same Reactor; RunEventLoop
        /// must still be called before queued work runs.
        /// </summary>
        static ReactorSingleton()
        {
            m_reactor = new Reactor();
        }

        public static Reactor Instance
        {
            get
            {
                return m_reactor;
            }
        }

        public static SynchronizationContext SynchronizationContext
        {
            get
            {
                return ReactorSingleton.Instance.SynchronizationContext;
            }
        }
    }

    public class Reactor : IReactor, IDisposable
    {
        public Reactor()
        {
            m_handlers = new Dictionary<WaitHandle, CallbackItem>();
            m_context = new ReactorSynchronizationContext();
            m_stopEvent = new ManualResetEvent(false);

            m_handlers.Add(m_stopEvent, new CallbackItem(StopHandler, null));
            m_handlers.Add(m_context.WaitHandle, new CallbackItem(m_context.SendOrPostCallbackHandler, null));
        }

        public SynchronizationContext SynchronizationContext
        {
            get
            {
                return m_context;
            }
        }

        /// <summary>
        /// Blocks until the worker applies the change. Called before RunEventLoop, it waits for the
        /// loop to start; called after the loop has ended, Send throws ThreadStateException. Adding
        /// a registered handle again replaces its callback and state.
        /// </summary>
        public void AddHandler(WaitHandle handle, System.Threading.SendOrPostCallback callback, object state)
        {
            CallbackItem item = new CallbackItem(callback, state);
            KeyValuePair<WaitHandle, CallbackItem> entry = new KeyValuePair<WaitHandle, CallbackItem>(handle, item);

            m_context.Send(InternalAddHandler, entry);
        }

        public void RemoveHandler(WaitHandle handle)
        {
            m_context.Send(InternalRemoveHandler, handle);
        }

        public void RunEventLoop()
        {
            RunEventLoop("Reactor Thread");
        }

        public void RunEventLoop(string name)
        {
            RunEventLoop(name, ThreadPriority.Normal);
        }

        /// <summary>
        /// Only the first call starts a thread; later calls return at once. Enabled is set before
        /// Start so that Send callers wait for the loop, and cleared if Start throws so that they
        /// are released with ThreadStateException.
        /// </summary>
        public void RunEventLoop(string name, ThreadPriority priority)
        {
            if (Interlocked.Exchange(ref m_started, 1) == 1)
            {
                return;
            }

            m_worker = new Thread(EventLoop);
            m_worker.Name = name;
            m_worker.Priority = priority;
            m_context.Enabled = true;

            try
            {
                m_worker.Start();
            }
            catch (Exception e)
            {
                m_context.Enabled = false;
                throw e;
            }
        }

        private void InternalRemoveHandler(object state)
        {
            if (!m_handlers.ContainsKey((WaitHandle)state))
            {
                return;
            }

            m_handlers.Remove((WaitHandle)state);
            // WaitAny gets a fresh array rebuilt after each change, so the next wait sees the new
            // set.
            m_handles = new WaitHandle[m_handlers.Keys.Count];
            m_handlers.Keys.CopyTo(m_handles, 0);
        }

        private void InternalAddHandler(object state)
        {
            KeyValuePair<WaitHandle, CallbackItem> entry = (KeyValuePair<WaitHandle, CallbackItem>)state;
            // WaitAny takes at most 64 handles; a further one is refused here, on the caller's
            // Send, rather than ending the loop.
            if (!m_handlers.ContainsKey(entry.Key) && m_handlers.Count >= 64)
                throw new NotSupportedException("The reactor can wait on at most 64 handles.");
            m_handlers[entry.Key] = entry.Value;

            m_handles = new WaitHandle[m_handlers.Keys.Count];
            m_handlers.Keys.CopyTo(m_handles, 0);
        }

        private void EventLoop()
        {
            try
            {
                SynchronizationContext.SetSynchronizationContext(m_context);
                m_handles = new WaitHandle[m_handlers.Keys.Count];
                m_handlers.Keys.CopyTo(m_handles, 0);

                while (!m_deactivated)
                {
                    int index = WaitHandle.WaitAny(m_handles);

                    // Stop is checked first. Otherwise the handle WaitAny returned is the one that
                    // runs, since WaitAny may have consumed its signal. The queue runs one item per wake.
                    if (m_stopEvent.WaitOne(0))
                    {
                        m_deactivated = true;
                    }
                    else if (m_handles[index] == m_context.WaitHandle)
                    {
                        // Runs one queued Send or Post item, which may itself be an AddHandler or
                        // RemoveHandler change that replaces m_handles.
                        m_context.SendOrPostCallbackHandler(null);
                    }
                    else
                    {
                        WaitHandle handle = m_handles[index];
                        m_handlers[handle].Execute();
                    }
                }
            }
            catch (Exception e)
            {
                RaiseThreadException(this, new ThreadExceptionEventArgs(e));
            }
            finally
            {
                // Clearing Enabled signals the context's cancel event, so a thread blocked in Send
                // wakes with ThreadStateException rather than waiting forever.
                m_deactivated = true;
                m_context.Enabled = false;
            }
        }

        private static void RaiseThreadException(object sender, ThreadExceptionEventArgs e)
        {
            // Handlers run on a pool thread, not on the ending worker; the empty default delegate
            // lets ThreadException be invoked with no subscribers.
            ThreadPool.QueueUserWorkItem((x) => ThreadException(sender, e));
        }

        private void StopHandler(object state)
        {
            m_deactivated = true;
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
                // A reactor that was never started is marked started here, so a later RunEventLoop
                // returns without starting a thread.
                if (Interlocked.Exchange(ref m_started, 1) == 1)
                {
                    // On the worker itself, Join would wait on its own thread and never return, so
                    // the stop and join are skipped there and m_deactivated ends the loop once the
                    // current callback returns.
                    if (SynchronizationContext.Current != m_context)
                    {
                        m_stopEvent.Set();
                        m_worker.Join();

                        // Disposed only after Join, once the worker no longer reads the queue.
                        m_context.Dispose();
                    }
                }

                m_deactivated = true;
                m_stopEvent.Close();
            }
        }

        public static event ThreadExceptionEventHandler ThreadException = delegate { };

        private System.Threading.ManualResetEvent m_stopEvent;
        private System.Threading.Thread m_worker;
        private Dictionary<System.Threading.WaitHandle, CallbackItem> m_handlers;
        private System.Threading.WaitHandle[] m_handles;
        private bool m_deactivated;
        private int m_started;
        private int m_disposed;
        private ReactorSynchronizationContext m_context;
    }
}
