/*
 * Wraps a Queue<T> so that every operation runs under one private lock. Callers either take items
 * directly with Dequeue or Peek, or call i_Dequeue or i_Peek to hand the front item to the
 * o_Dequeue or o_Peek event subscribers.
 */
using System;
using System.Collections.Generic;

namespace Vallerix.Cmm.Server.Interface
{
    public class Q<T>
    {
        private object q_lock = new object();
        Queue<T> q = new Queue<T>();

        public void Clear()
        {
            lock (q_lock)
            {
                q.Clear();
            }
        }

        public void Enqueue(T data)
        {
            lock (q_lock)
            {
                q.Enqueue(data);
            }
        }

        /// <summary>
        /// Removes an item only if o_Dequeue has a subscriber. The handler runs while the lock is
        /// held, so handlers on other threads that touch this queue block until it returns.
        /// </summary>
        public void i_Dequeue()
        {
            lock (q_lock)
            {
                if ((o_Dequeue != null) && (q.Count > 0))
                {
                    o_Dequeue(q.Dequeue());
                }
            }
        }

        public void i_Peek()
        {
            lock (q_lock)
            {
                if ((o_Peek != null) && (q.Count > 0))
                {
                    o_Peek(q.Peek());
                }
            }
        }

        /// <summary>
        /// Returns default(T) when the queue is empty, which cannot be told apart from a stored
        /// default value. Check Count first when that matters.
        /// </summary>
        public T Dequeue()
        {
            lock (q_lock)
            {
                T data = default(T);
                if ((q.Count > 0))
                {
                    data = q.Dequeue();
                }
                return data;
            }
        }

        public T Peek()
        {
            lock (q_lock)
            {
                T data = default(T);
                if ((q.Count > 0))
                {
                    data = q.Peek();
                }
                return data;
            }
        }

        public int Count
        {
            get
            {
                lock (q_lock)
                {
                    return q.Count;
                }
            }
        }

        public event Action<T> o_Dequeue;
        public event Action<T> o_Peek;
    }
}
