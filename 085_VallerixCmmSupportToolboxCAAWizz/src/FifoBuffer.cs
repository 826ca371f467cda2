/*
 * Keeps only the most recent items, up to a fixed capacity, in a list that drops items from the
 * front, so index 0 always holds the oldest item kept.
 */
using System.Collections.Generic;

namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    /// <summary>First-in first-out buffer of fixed capacity: Add drops the oldest item when full.</summary>
    public class FifoBuffer<T>
    {
        private readonly List<T> _items;
        private readonly int _capacity;

        public FifoBuffer(int capacity)
        {
            _capacity = capacity;
            _items = new List<T>(capacity);
        }

        public int Count { get { return _items.Count; } }

        public T this[int index] { get { return _items[index]; } }

        public void Add(T item)
        {
            // For example, with capacity 3 and a, b, c held, adding d removes a and leaves b, c,
            // d; the indexer then gives b at 0 and d at 2.
            if (_items.Count >= _capacity)
                _items.RemoveAt(0);
            _items.Add(item);
        }
    }
}
