using System;
using System.Collections.Generic;
using System.Threading;

namespace Meltazo.IO
{
    /// <summary>
    /// Represents a simple thread-safe queueing/buffering structure.
    /// </summary>
    /// <typeparam name="T">
    /// The type of element stored.
    /// </typeparam>
    public class SafeQueue<T> : IDisposable
    {
        #region constructors

        /// <summary>
        /// Initializes a new instance of the Meltazo.IO.SafeQueue(T) class.
        /// </summary>
        public SafeQueue()
            : this(new Queue<T>())
        {}

        /// <summary>
        /// Initializes a new instance of the Meltazo.IO.SafeQueue(T) class.
        /// </summary>
        /// <param name="collection">
        /// The collection whose elements are copied to the new Meltazo.IO.SafeQueue(T).
        /// </param>
        public SafeQueue(IEnumerable<T> collection)
            : this(new Queue<T>(collection))
        {}

        /// <summary>
        /// Initializes a new instance of the Meltazo.IO.SafeQueue(T) class.
        /// </summary>
        /// <param name="capacity">
        /// The initial number of elements that the Meltazo.IO.SafeQueue(T) can contain.
        /// </param>
        public SafeQueue(int capacity)
            : this(new Queue<T>(capacity))
        {}

        /// <summary>
        /// Initializes a new instance of the Meltazo.IO.SafeQueue(T) class.
        /// This is the backing constructor.
        /// </summary>
        SafeQueue(Queue<T> queue)
        {
            // The queue passed in is used directly, so this instance owns it and no other code
            // should touch it.
            m_queue = queue;
            m_syncObject = new Object();
        }

        #endregion
        #region events

        /// <summary>
        /// Occurs when the Meltazo.IO.SafeQueue(T) is being disposed.
        /// </summary>
        /// <remarks>
        /// This is useful for cleaning up objects that are enqueued.
        /// </remarks>
        public event EventHandler<DisposingEnumerableEventArgs<T>> Disposing;

        /// <summary>
        /// Raises the Disposing event.
        /// </summary>
        /// <param name="e">
        /// An Meltazo.IO.DisposingEnumerableEventArgs(T) that contains the event data.
        /// </param>
        void RaiseDisposing(DisposingEnumerableEventArgs<T> e)
        {
            // Copying the delegate first means a handler removed on another thread between the
            // check and the call cannot cause a null call.
            var notEmptyHandler = Disposing;
            if (notEmptyHandler != null)
                notEmptyHandler(this, e);
        }

        #endregion
        #region methods

        /// <summary>
        /// Releases all resources used by this Meltazo.IO.SafeQueue(T).
        /// </summary>
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Releases the unmanaged resources used by this Meltazo.IO.SafeQueue(T)
        /// and optionally releases the managed resources.
        /// </summary>
        /// <param name="disposing">
        /// Indicates whether this method should dispose managed resources as well.
        /// </param>
        protected virtual void Dispose(Boolean disposing)
        {
            // Set before taking the lock so that new calls fail in GuardDisposal even while
            // disposal is still running.
            m_isDisposed = true;

            if (disposing)
            {
                // we are only freeing safe managed references here
                lock (m_syncObject)
                {
                    // The event exists only if WaitHandle was read at least once, so it may still
                    // be null here.
                    if (m_notEmpty != null)
                        m_notEmpty.Close();

                    // Raised under the lock so no other thread can enqueue or dequeue while
                    // handlers look at the remaining items.
                    RaiseDisposing(new DisposingEnumerableEventArgs<T>(m_queue));
                }
            }
        }

        /// <summary>
        /// Blocks the current thread until something can be dequeued.
        /// </summary>
        public void WaitForQueueNotEmpty()
        {
            GuardDisposal();
            // Reading WaitHandle creates the event on first use, already set if items are queued.
            WaitHandle.WaitOne();
        }

        /// <summary>
        /// Blocks the current thread until something can be dequeued or the timeout occurs.
        /// </summary>
        /// <param name="milliseconds">
        /// The number of milliseconds to wait. -or- -1 to wait indefinitely.
        /// </param>
        /// <returns>
        /// false if timeout otherwise true.
        /// </returns>
        public Boolean WaitForQueueNotEmpty(Int32 milliseconds)
        {
            GuardDisposal();
            // A return of true only means the queue was not empty when signaled; another consumer
            // may empty it before this thread dequeues.
            return WaitHandle.WaitOne(milliseconds, false);
        }

        /// <summary>
        /// Removes all objects from the Meltazo.IO.SafeQueue(T).
        /// </summary>
        public void Clear()
        {
            GuardDisposal();

            lock (m_syncObject)
            {
                m_queue.Clear();

                // The event is reset under the same lock as the clear so a waiting thread does not
                // wake on an empty queue.
                if (m_notEmpty != null)
                    m_notEmpty.Reset();
            }
        }

        /// <summary>
        /// Returns the object at the beginning of the Meltazo.IO.SafeQueue(T) without removing it.
        /// </summary>
        /// <returns>
        /// The object at the beginning of the Meltazo.IO.SafeQueue(T).
        /// </returns>
        public T Peek()
        {
            GuardDisposal();
            T item = default(T);

            lock (m_syncObject)
            {
                // note that we don't care if the Queue is empty because it will
                // actually throw an exception which is what we want to happen
                item = m_queue.Peek();
            }

            return item;
        }

        /// <summary>
        /// Adds an object to the end of the Meltazo.IO.SafeQueue(T).
        /// </summary>
        /// <param name="item">
        /// The object to add to the Meltazo.IO.SafeQueue(T).
        /// </param>
        public void Enqueue(T item)
        {
            GuardDisposal();

            lock (m_syncObject)
            {
                m_queue.Enqueue(item);

                // Setting the event inside the lock keeps the signal in step with the count seen
                // by Dequeue.
                if (m_notEmpty != null)
                    m_notEmpty.Set();
            }
        }

        /// <summary>
        /// Removes and returns the object at the beginning of the Meltazo.IO.SafeQueue(T). Blocks if empty.
        /// </summary>
        /// <returns>
        /// The object that is removed from the beginning of the Meltazo.IO.SafeQueue(T).
        /// </returns>
        public T Dequeue()
        {
            GuardDisposal();
            T item = default(T);

            // The count is read without the lock, so this only decides whether to wait; the real
            // removal is checked again under the lock.
            while (true)
            {
                if (m_queue.Count == 0)
                    WaitForQueueNotEmpty();

                // Two consumers woken together can both get here with only one item, so the
                // second one goes back to waiting.
                lock (m_syncObject)
                {
                    // SafeQueue.Clear() in the middle of SafeQueue.Dequeue() also leads back to waiting
                    if (m_queue.Count == 0)
                        continue;

                    item = m_queue.Dequeue();

                    // The event is reset only when this removal empties the queue, so waiters still
                    // wake while items remain.
                    if (m_notEmpty != null && m_queue.Count == 0)
                        m_notEmpty.Reset();
                    break;
                }
            }

            return item;
        }

        #endregion
        #region properties

        /// <summary>
        /// Gets the number of elements contained in the Meltazo.IO.SafeQueue(T).
        /// </summary>
        public Int32 Count
        {
            // Read without the lock, so the value can already be stale when the caller uses it.
            get { return m_queue.Count; }
        }

        /// <summary>
        /// Gets the System.Threading.WaitHandle for this Meltazo.IO.SafeQueue(T).
        /// </summary>
        /// <remarks>
        /// The handle gets signaled when the Queue is not empty.
        /// </remarks>
        public WaitHandle WaitHandle
        {
            get
            {
                GuardDisposal();

                // if this is the first time the WaitHandle is access then
                // create the event and set it to true if there are items in the queue
                if (m_notEmpty == null)
                {
                    // Double-checked creation: the outer test avoids the lock on later reads, and
                    // the inner test stops two threads from each making an event.
                    lock (m_syncObject)
                    {
                        if (m_notEmpty == null)
                            m_notEmpty = new ManualResetEvent(m_queue.Count > 0);
                    }
                }

                return m_notEmpty;
            }
        }

        #endregion
        #region implementation

        void GuardDisposal()
        {
            // Every public member except Count checks this first, so calls after Dispose throw
            // ObjectDisposedException.
            if (m_isDisposed)
                throw new ObjectDisposedException(GetType().Name);
        }

        #endregion
        #region fields

        Queue<T> m_queue;
        Object m_syncObject;
        ManualResetEvent m_notEmpty;
        Boolean m_isDisposed;

        #endregion
    }
}
