/*
 * Wraps a Dictionary and tracks whether it has changed since the last Clean. Its own flag is set
 * by adds, removals and clears, and by assignments that store a new key or a different value.
 * IsDirty also reports true when any stored value that implements IPersistStatus is itself dirty.
 * To support that it keeps a side list of such values, seeded from the constructor's contents and
 * kept in step by each mutating member. Clean resets the flag and cleans every listed value, while
 * reads and enumeration go straight to the inner dictionary.
 */
using System;
using System.Collections;
using System.Collections.Concurrent;
using System.Collections.Generic;

namespace Meltazo.Calibration
{
    public class DirtyDictionary<TKey, TValue> : IDictionary<TKey, TValue>, IPersistStatus
    {
        /// <summary>
        /// Left null when TValue is a value type, so such values are never consulted for dirtiness.
        /// Otherwise it holds one entry per stored value that implements IPersistStatus, so a value
        /// stored under two keys appears twice.
        /// </summary>
        private List<IPersistStatus> m_dirtyList;
        private Dictionary<TKey, TValue> m_dict;
        /// <summary>
        /// Covers changes to the dictionary itself; changes inside stored values are found through
        /// the dirty list.
        /// </summary>
        private bool m_isDirty;

        public DirtyDictionary()
        {
            m_dict = new Dictionary<TKey, TValue>();
            CreateDirtyList();
        }

        public DirtyDictionary(IDictionary<TKey, TValue> dictionary)
        {
            m_dict = new Dictionary<TKey, TValue>(dictionary);
            CreateDirtyList();
        }

        public DirtyDictionary(IEqualityComparer<TKey> comparer)
        {
            m_dict = new Dictionary<TKey, TValue>(comparer);
            CreateDirtyList();
        }

        public DirtyDictionary(int capacity)
        {
            m_dict = new Dictionary<TKey, TValue>(capacity);
            CreateDirtyList();
        }

        public DirtyDictionary(IDictionary<TKey, TValue> dictionary, IEqualityComparer<TKey> comparer)
        {
            m_dict = new Dictionary<TKey, TValue>(dictionary, comparer);
            CreateDirtyList();
        }

        public DirtyDictionary(int capacity, IEqualityComparer<TKey> comparer)
        {
            m_dict = new Dictionary<TKey, TValue>(capacity, comparer);
            CreateDirtyList();
        }
        
        private void CreateDirtyList()
        {
            // For value types the list stays null, so IsDirty and Clean look only at the own flag.
            if (typeof(TValue).IsValueType)
            {
                // no dirty list needed.
                return;
            }

            m_dirtyList = new List<IPersistStatus>();
            // The own flag stays false here, so a fresh instance reads as dirty only if one of its
            // copied values already reports IsDirty.
            foreach (var value in m_dict.Values)
            {
                if (value is IPersistStatus)
                {
                    m_dirtyList.Add((IPersistStatus)value);
                }
            }
        }

        private void UpdateDirtyList()
        {
            if (m_dirtyList == null)
            {
                // no dirty list needed.
                return;
            }

            m_dirtyList.Clear();
            foreach (var value in m_dict.Values)
            {
                if (value is IPersistStatus)
                {
                    m_dirtyList.Add((IPersistStatus)value);
                }
            }
        }

        private void AddToDirtyList(TValue item)
        {
            if (m_dirtyList == null)
            {
                // no dirty list needed.
                return;
            }
            if (item is IPersistStatus)
            {
                m_dirtyList.Add((IPersistStatus)item);
            }
        }

        private void ClearDirtyList()
        {
            if (m_dirtyList == null)
            {
                // no dirty list needed.
                return;
            }
            m_dirtyList.Clear();
        }

        private void RemoveFromDirtyList(TValue item)
        {
            if (m_dirtyList == null)
            {
                // no dirty list needed.
                return;
            }
            if (item is IPersistStatus)
            {
                // List.Remove takes out only the first entry that Equals the item, so when a value
                // is stored twice one entry stays listed.
                m_dirtyList.Remove((IPersistStatus)item);
            }
        }

        #region IPersistStatus

        public bool IsDirty
        {
            get
            {
                // Returns on the own flag before walking the list; otherwise it costs one IsDirty
                // call per tracked value.
                if (m_isDirty)
                {
                    return true;
                }
                if (m_dirtyList != null)
                {
                    foreach (var value in m_dirtyList)
                    {
                        if (value.IsDirty)
                        {
                            return true;
                        }
                    }
                }
                return false;
            }
        }

        public void Clean()
        {
            if (m_dirtyList != null)
            {
                // Cleans every tracked value before resetting the own flag, so IsDirty afterwards
                // is false unless some value still reports dirty after its own Clean.
                foreach (var value in m_dirtyList)
                {
                    value.Clean();
                }
            }
            m_isDirty = false;
        }

        #endregion

        #region IDictionary<TKey,TValue>

        public void Add(TKey key, TValue value)
        {
            // Dictionary.Add throws on a duplicate key before the list or the flag change, so a
            // failed add leaves this object's state as it was.
            m_dict.Add(key, value);
            AddToDirtyList(value);
            m_isDirty = true;
        }

        public bool ContainsKey(TKey key)
        {
            return m_dict.ContainsKey(key);
        }

        public ICollection<TKey> Keys
        {
            get { return m_dict.Keys; }
        }

        public bool Remove(TKey key)
        {
            if (!m_dict.ContainsKey(key))
            {
                return false;
            }

            // The old value comes off the list before it leaves the dictionary. The key was
            // checked just above, so Remove returns true and the flag ends up set.
            RemoveFromDirtyList(m_dict[key]);
            m_isDirty = m_dict.Remove(key);

            return m_isDirty;
        }

        public bool TryGetValue(TKey key, out TValue value)
        {
            return m_dict.TryGetValue(key, out value);
        }

        public ICollection<TValue> Values
        {
            get { return m_dict.Values; }
        }

        public TValue this[TKey key]
        {
            get
            {
                return m_dict[key];
            }
            set
            {
                // Replacing an existing key drops the old value from the list and then adds the
                // new one. The flag is set only if the two differ by object.Equals, so writing
                // back an equal value, such as the same reference, adds no dirtiness. A new key
                // always marks the dictionary dirty.
                if (m_dict.ContainsKey(key))
                {
                    var oldItem = m_dict[key];
                    RemoveFromDirtyList(oldItem);
                    if (!(object.Equals(oldItem, value)))
                    {
                        m_isDirty = true;
                    }
                }
                else
                {
                    m_isDirty = true;
                }
                m_dict[key] = value;
                AddToDirtyList(value);
            }
        }

        #endregion

        #region ICollection<KeyValuePair<TKey,TValue>>
            
        public void Add(KeyValuePair<TKey, TValue> item)
        {
            // Goes through the ICollection interface, which adds the pair's key and value as
            // Add(key, value) does and also throws on a duplicate key.
            ICollection<KeyValuePair<TKey, TValue>> dict = m_dict;
            if (dict == null)
            {
                throw new InvalidOperationException(string.Empty);
            }
            dict.Add(item);
            AddToDirtyList(item.Value);
            m_isDirty = true;
        }

        public void Clear()
        {
            var dict = m_dict;
            if (dict == null)
            {
                throw new InvalidOperationException(string.Empty);
            }
            // Clear marks the dictionary dirty even if it was already empty. Emptying the list
            // means IsDirty then depends on the flag alone.
            dict.Clear();
            ClearDirtyList();
            m_isDirty = true;
        }

        public bool Contains(KeyValuePair<TKey, TValue> item)
        {
            ICollection<KeyValuePair<TKey, TValue>> dict = m_dict;
            if (dict == null)
            {
                throw new InvalidOperationException(string.Empty);
            }
            // Matches only when the key exists and its stored value equals the pair's value under
            // the default equality comparer.
            return dict.Contains(item);
        }

        public void CopyTo(KeyValuePair<TKey, TValue>[] array, int arrayIndex)
        {
            ICollection<KeyValuePair<TKey, TValue>> dict = m_dict;
            if (dict == null)
            {
                throw new InvalidOperationException(string.Empty);
            }
            dict.CopyTo(array, arrayIndex);
        }

        public int Count
        {
            get
            {
                var dict = m_dict;
                if (dict == null)
                {
                    throw new InvalidOperationException(string.Empty);
                }
                return dict.Count;
            }
        }

        public bool IsReadOnly
        {
            get
            {
                ICollection<KeyValuePair<TKey, TValue>> dict = m_dict;
                if (dict == null)
                {
                    throw new InvalidOperationException(string.Empty);
                }
                return dict.IsReadOnly;
            }
        }

        public bool Remove(KeyValuePair<TKey, TValue> item)
        {
            ICollection<KeyValuePair<TKey, TValue>> dict = m_dict;
            if (dict == null)
            {
                throw new InvalidOperationException(string.Empty);
            }
            // Removes only when both key and value match; a pair whose value differs changes
            // nothing and returns false.
            var removed = dict.Remove(item);
            if (removed)
            {
                RemoveFromDirtyList(item.Value);
                m_isDirty = true;
            }
            
            return removed;
        }

        #endregion

        #region IEnumerable<KeyValuePair<TKey,TValue>>
        
        /// <summary>
        /// Stored values are exposed directly, and changes made to them show in IsDirty only when
        /// they implement IPersistStatus.
        /// </summary>
        public IEnumerator<KeyValuePair<TKey, TValue>> GetEnumerator()
        {
            return m_dict.GetEnumerator();
        }

        #endregion

        #region IEnumerable

        IEnumerator IEnumerable.GetEnumerator()
        {
            return m_dict.GetEnumerator();
        }

        #endregion

    }
}
