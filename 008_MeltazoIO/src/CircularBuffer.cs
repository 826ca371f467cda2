/*
 * Keeps the most recent items, up to a fixed capacity, in a ring array. m_head marks the slot of
 * the oldest item and m_count the number held, so logical index i lives at (m_head + i) mod
 * capacity. Add writes after the newest item and, when the buffer is full, overwrites the oldest.
 * The indexer, the enumerator and EnsureCapacity all read through that mapping.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace Meltazo.IO
{
    /// <summary>
    /// A fixed-capacity history: Add appends and, once full, drops the oldest item. Index 0 is the
    /// oldest item held.
    /// </summary>
    public class CircularBuffer<T> : IEnumerable<T>
    {
        public CircularBuffer(int capacity)
        {
            if (capacity <= 0)
            {
                throw new ArgumentOutOfRangeException("capacity");
            }

            m_items = new T[capacity];
        }

        public int Capacity
        {
            get { return m_items.Length; }
        }

        public int Count
        {
            get { return m_count; }
        }

        public T this[int index]
        {
            get
            {
                if (index < 0 || index >= m_count)
                {
                    throw new ArgumentOutOfRangeException("index");
                }

                // With capacity 3, head 2 and count 3, index 0 maps to slot 2 and index 1 wraps to
                // slot 0.
                return m_items[(m_head + index) % m_items.Length];
            }
        }

        public void Add(T item)
        {
            m_items[(m_head + m_count) % m_items.Length] = item;
            if (m_count < m_items.Length)
            {
                m_count++;
            }
            else
            {
                // The buffer was full, so the slot just written held the oldest item; the head
                // moves on one and Count stays at Capacity.
                m_head = (m_head + 1) % m_items.Length;
            }
        }

        public void Clear()
        {
            // Clearing the array drops its references, so the discarded items can be collected.
            Array.Clear(m_items, 0, m_items.Length);
            m_head = 0;
            m_count = 0;
        }

        /// <summary>
        /// Grows the capacity to at least <paramref name="capacity"/>, keeping the items held; it
        /// never shrinks.
        /// </summary>
        public void EnsureCapacity(int capacity)
        {
            if (capacity <= m_items.Length)
            {
                return;
            }

            var items = new T[capacity];
            for (int i = 0; i < m_count; i++)
            {
                // Copies in logical order through the indexer, so the oldest item lands at slot 0
                // and the head can be reset to 0.
                items[i] = this[i];
            }

            m_items = items;
            m_head = 0;
        }

        public IEnumerator<T> GetEnumerator()
        {
            for (int i = 0; i < m_count; i++)
            {
                yield return this[i];
            }
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        T[] m_items;
        int m_head;
        int m_count;
    }
}
