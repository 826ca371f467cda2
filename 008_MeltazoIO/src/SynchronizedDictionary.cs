/*
 * Wraps a Dictionary so that every dictionary, collection and enumerator call runs inside a lock
 * on one sync object. The outer class owns a private copy of the Dictionary and hands out Keys,
 * Values and enumerators that take that same lock, so code holding SyncRoot shuts them all out.
 * Each lock covers a single call only. A sequence such as check-then-add, or a whole enumeration,
 * is atomic only if the caller locks SyncRoot around it, which works because Monitor locks are
 * reentrant.
 */
using System;
using System.Collections;
using System.Collections.Generic;

namespace Meltazo.IO
{
    /// <summary>
    /// Represents a collection of keys and values that are guaranteed to only be accessed one thread at a time.
    /// </summary>
    /// <typeparam name="TKey">The type of the keys in the dictionary.</typeparam>
    /// <typeparam name="TValue">The type of the values in the dictionary.</typeparam>
    public class SynchronizedDictionary<TKey, TValue> : IDictionary<TKey, TValue>
    {
        #region Nested Types

        /// <summary>
        /// Forwards each enumerator call to the inner enumerator under the shared lock. The lock is
        /// released between calls, so a dictionary write between two MoveNext calls can invalidate
        /// the inner Dictionary enumerator, which then throws InvalidOperationException.
        /// </summary>
        class SynchronizedEnumerator<T> : IEnumerator<T>
        {
            #region Constructors

            public SynchronizedEnumerator(Object syncRoot, IEnumerator<T> enumerator)
            {
                m_syncRoot = syncRoot;
                m_enumerator = enumerator;
            }

            #endregion
            #region IEnumerator<T> Members

            public void Dispose()
            {}

            public void Reset()
            {
                lock (m_syncRoot)
                    m_enumerator.Reset();
            }

            public Boolean MoveNext()
            {
                lock (m_syncRoot)
                    return m_enumerator.MoveNext();
            }

            public T Current
            {
                get { lock (m_syncRoot) return m_enumerator.Current; }
            } 

            #endregion
            #region IEnumerator Members

            Object IEnumerator.Current
            {
                get { return Current; }
            } 

            #endregion
            #region Fields

            Object m_syncRoot;
            IEnumerator<T> m_enumerator;

            #endregion
        }

        /// <summary>
        /// A view over the Dictionary's live Keys or Values collection, guarded by the dictionary's
        /// lock, so it reflects later dictionary changes rather than a snapshot.
        /// </summary>
        class SynchronizedCollection<T> : ICollection<T>
        {
            #region Constructors

            public SynchronizedCollection(Object syncRoot, ICollection<T> items)
            {
                m_syncRoot = syncRoot;
                m_items = items;
            }

            #endregion
            #region ICollection<T> Members

            /// <summary>
            /// Add, Clear and Remove pass straight to the wrapped KeyCollection or ValueCollection,
            /// which reject changes with NotSupportedException; IsReadOnly reports true to match.
            /// </summary>
            public void Add(T item)
            {
                lock (m_syncRoot)
                    m_items.Add(item);
            }

            public void Clear()
            {
                lock (m_syncRoot)
                    m_items.Clear();
            }

            public Boolean Contains(T item)
            {
                lock (m_syncRoot)
                    return m_items.Contains(item);
            }

            public void CopyTo(T[] array, Int32 arrayIndex)
            {
                lock (m_syncRoot)
                    m_items.CopyTo(array, arrayIndex);
            }

            public Int32 Count
            {
                get { lock (m_syncRoot) return m_items.Count; }
            }

            public Boolean IsReadOnly
            {
                get { return true; }
            }

            public Boolean Remove(T item)
            {
                lock (m_syncRoot)
                    return m_items.Remove(item);
            }

            #endregion
            #region IEnumerable<T> Members

            /// <summary>
            /// The inner enumerator is obtained under the lock, and the returned wrapper reuses the
            /// same lock object for each later call.
            /// </summary>
            public IEnumerator<T> GetEnumerator()
            {
                lock (m_syncRoot)
                    return new SynchronizedEnumerator<T>(m_syncRoot, m_items.GetEnumerator());
            }

            #endregion
            #region IEnumerable Members

            IEnumerator IEnumerable.GetEnumerator()
            {
                return GetEnumerator();
            }

            #endregion
            #region Fields

            Object m_syncRoot;
            ICollection<T> m_items;

            #endregion
        }

        #endregion
        #region Constructors

        /// <summary>
        /// Creates a new lock object that other code can reach only through SyncRoot.
        /// </summary>
        public SynchronizedDictionary()
        {
            m_sync = new Object();
            m_dictionary = new Dictionary<TKey, TValue>();
        }

        /// <summary>
        /// Passing the same object to several dictionaries makes them share one lock. Null is
        /// rejected here because a later lock statement on null would throw.
        /// </summary>
        public SynchronizedDictionary(Object syncRoot)
        {
            if (syncRoot == null)
                throw new ArgumentNullException("syncRoot");

            m_sync = syncRoot;
            m_dictionary = new Dictionary<TKey, TValue>();
        }

        /// <summary>
        /// Copies the entries into a new Dictionary, so later changes to the passed dictionary are
        /// not seen here and vice versa. The copy uses the default key comparer, not the comparer
        /// of the source.
        /// </summary>
        public SynchronizedDictionary(Object syncRoot, IDictionary<TKey, TValue> dictionary)
        {
            if (syncRoot == null)
                throw new ArgumentNullException("syncRoot");

            if (dictionary == null)
                throw new ArgumentNullException("dictionary");

            m_sync = syncRoot;
            m_dictionary = new Dictionary<TKey, TValue>(dictionary);
        }

        /// <summary>
        /// A null comparer falls back to the default equality comparer, the same one the
        /// parameterless constructor uses.
        /// </summary>
        public SynchronizedDictionary(Object syncRoot, IEqualityComparer<TKey> comparer)
        {
            if (syncRoot == null)
                throw new ArgumentNullException("syncRoot");

            if (comparer == null)
                comparer = EqualityComparer<TKey>.Default;

            m_sync = syncRoot;
            m_dictionary = new Dictionary<TKey, TValue>(comparer);
        }

        #endregion
        #region Properties

        /// <summary>
        /// Gets the object that can be used to synchronize access to the dictionary.
        /// </summary>
        /// <value>
        /// An object that can be used to synchronize access to the dictionary.
        /// </value>
        public Object SyncRoot
        {
            get { return m_sync; }
        }

        #endregion
        #region IDictionary<TKey,TValue> 

        /// <summary>
        /// Keyed members check for a null key before taking the lock, so a null key throws
        /// ArgumentNullException without contending for it. When TKey is a value type, the check is
        /// always false.
        /// </summary>
        public void Add(TKey key, TValue value)
        {
            if (key == null)
                throw new ArgumentNullException("key");

            lock (SyncRoot)
                m_dictionary.Add(key, value);
        }

        /// <summary>
        /// The result can be stale by the next call. For check-then-add, hold SyncRoot around both
        /// calls.
        /// </summary>
        public bool ContainsKey(TKey key)
        {
            if (key == null)
                throw new ArgumentNullException("key");

            lock (SyncRoot)
                return m_dictionary.ContainsKey(key);
        }

        /// <summary>
        /// Each read returns a new wrapper around the Dictionary's live key collection, sharing
        /// this dictionary's lock.
        /// </summary>
        public ICollection<TKey> Keys
        {
            get
            {
                lock (SyncRoot)
                    return new SynchronizedCollection<TKey>(SyncRoot, m_dictionary.Keys);
            }
        }

        public bool Remove(TKey key)
        {
            if (key == null)
                throw new ArgumentNullException("key");

            lock (SyncRoot)
                return m_dictionary.Remove(key);
        }

        public bool TryGetValue(TKey key, out TValue value)
        {
            if (key == null)
                throw new ArgumentNullException("key");

            lock (SyncRoot)
                return m_dictionary.TryGetValue(key, out value);
        }

        public ICollection<TValue> Values
        {
            get
            {
                lock (SyncRoot)
                    return new SynchronizedCollection<TValue>(SyncRoot, m_dictionary.Values);
            }
        }

        /// <summary>
        /// The getter throws KeyNotFoundException for a missing key. The setter adds or overwrites,
        /// whereas Add throws ArgumentException on a duplicate key.
        /// </summary>
        public TValue this[TKey key]
        {
            get
            {
                if (key == null)
                    throw new ArgumentNullException("key");

                lock (SyncRoot)
                    return m_dictionary[key];
            }
            set
            {
                if (key == null)
                    throw new ArgumentNullException("key");

                lock (SyncRoot)
                    m_dictionary[key] = value;
            }
        } 

        #endregion
        #region ICollection<KeyValuePair<TKey,TValue>> Members

        /// <summary>
        /// Goes through Dictionary's ICollection interface, which acts like Add(key, value) and
        /// throws on a duplicate key.
        /// </summary>
        public void Add(KeyValuePair<TKey, TValue> item)
        {
            lock (SyncRoot)
                ((ICollection<KeyValuePair<TKey, TValue>>)m_dictionary).Add(item);
        }

        public void Clear()
        {
            lock (SyncRoot)
                m_dictionary.Clear();
        }

        /// <summary>
        /// Matches only when the key is present and its stored value equals item.Value under the
        /// default value comparer. For example, with key 1 mapped to "a", the pair (1, "b") is not
        /// contained.
        /// </summary>
        public bool Contains(KeyValuePair<TKey, TValue> item)
        {
            lock (SyncRoot)
                return ((ICollection<KeyValuePair<TKey, TValue>>)m_dictionary).Contains(item);
        }

        public void CopyTo(KeyValuePair<TKey, TValue>[] array, Int32 arrayIndex)
        {
            lock (SyncRoot)
               ((ICollection<KeyValuePair<TKey, TValue>>)m_dictionary).CopyTo(array, arrayIndex);
        }

        public Int32 Count
        {
            get { lock (SyncRoot) return m_dictionary.Count; }
        }

        public Boolean IsReadOnly
        {
            get { return false; }
        }

        /// <summary>
        /// Removes the entry only when both key and value match, using the same test as Contains.
        /// </summary>
        public Boolean Remove(KeyValuePair<TKey, TValue> item)
        {
            lock (SyncRoot)
                return ((ICollection<KeyValuePair<TKey, TValue>>)m_dictionary).Remove(item);
        }

        #endregion
        #region IEnumerable<KeyValuePair<TKey,TValue>> Members

        /// <summary>
        /// Dictionary's struct enumerator is boxed once when passed as IEnumerator, so every
        /// MoveNext call on the wrapper advances that single boxed copy.
        /// </summary>
        public IEnumerator<KeyValuePair<TKey, TValue>> GetEnumerator()
        {
            lock (SyncRoot)
                return new SynchronizedEnumerator<KeyValuePair<TKey,TValue>>(SyncRoot, m_dictionary.GetEnumerator());
        }

        #endregion
        #region IEnumerable Members

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }

        #endregion
        #region Fields

        Object m_sync;
        Dictionary<TKey, TValue> m_dictionary;

        #endregion
    }
}
