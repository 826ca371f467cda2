using System;
using System.Collections.Generic;

namespace Meltazo.IO
{
    /// <summary>
    /// Represents a fixed capacity pool of reusable arrays. It is useful as a way to
    /// reduce garbage collection activity for situation where the time taken to allocate
    /// a fresh buffer dwarfs the time taken to use it.
    /// </summary>
    /// <typeparam name="T">The type of element contained within the array.</typeparam>
    public class BufferPool<T>
    {
        private int m_limit;
        private object m_syncObject;
        private Stack<T[]> m_pool;

        #region Constructor
        /// <summary>
        /// Initializes a new instance of a <see cref="BufferPool{T}"/> using the specified maximum capacity.
        /// Note that the size of buffers being put/taken from the pool is not limited.  Buffers are considered
        /// compatible if they contain a sufficient number of elements.
        /// </summary>
        /// <param name="limit">The total number of arrays that the pool may maintain.</param>
        public BufferPool(int limit)
        {
            // Buffers of any size are kept; a caller must check that a taken array is long enough.
            m_pool = new Stack<T[]>(limit);
            m_limit = limit;
            m_syncObject = new object();
        }
        #endregion

        /// <summary>
        /// The maximum number of array instances that the pool will maintain.
        /// </summary>
        public int Limit
        {
            get { return m_limit; }
        }

        /// <summary>
        /// The number of buffers in the pool available for use.
        /// </summary>
        public int Count
        {
            // Read without the lock, so the value may be stale.
            get { return m_pool.Count; }
        }

        /// <summary>
        /// Removes all buffers from the pool, preparing them for garbage collection.
        /// </summary>
        public void Clear()
        {
            lock (m_syncObject)
            {
                m_pool.Clear();
            }
        }

        /// <summary>
        /// Returns an array to the pool for future use.
        /// </summary>
        /// <param name="buffer">The array to be returned to the pool.</param>
        /// <returns>True if the buffer was successfully added to the pool. False, if the pool
        /// contains the maximum number of allowable instances already.</returns>
        public bool Return(T[] buffer)
        {
            // The unlocked check skips the lock when the pool is full; it is repeated inside the
            // lock because another thread may have filled the pool in between.
            if (m_pool.Count < Limit)
            {
                lock (m_syncObject)
                {
                    if (m_pool.Count < Limit)
                    {
                        // Add only if pool is not at capacity.
                        m_pool.Push(buffer);
                        return true;
                    }
                }
            }

            // A rejected buffer is simply not kept.
            return false;
        }

        /// <summary>
        /// Take a fixed length array from the from the pool.
        /// </summary>
        /// <returns>The new fixed length array. If the pool is empty,
        /// the value will be null.</returns>
        public T[] Take()
        {
            // Same double check as Return; with the pool empty, this returns null without taking
            // the lock.
            if (m_pool.Count > 0)
            {
                lock (m_syncObject)
                {
                    if (m_pool.Count > 0)
                    {
                        return m_pool.Pop();
                    }
                }
            }

            return null;
        }
    }
}
