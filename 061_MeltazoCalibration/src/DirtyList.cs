/*
 * Wraps a List<T> and sets its own dirty flag on insert, add, remove and clear, and on an index
 * assignment that stores a different value. It also reports dirty when any element implementing
 * IPersistStatus is dirty. Those elements are mirrored in a side list kept in step by each
 * mutating member, and Clean cleans them all before resetting the flag. AsReadOnly and the
 * protected List property expose the inner list, and changes made through List bypass the dirty
 * tracking.
 */
using System;
using System.Collections.Generic;

namespace Meltazo.Calibration
{
    /// <summary>
    /// Basic collection that can provide a read-only view into itself.
    /// </summary>
    public class DirtyList<T> : IList<T>, IPersistStatus
    {
        /// <summary>
        /// Null when T is a value type. Otherwise it holds one entry per element that implements
        /// IPersistStatus, with repeats when the same element is added twice.
        /// </summary>
        private List<IPersistStatus> m_dirtyList;
        private List<T> m_list;
        private bool m_isDirty;

        protected IList<T> List
        {
            get
            {
                return m_list;
            }
        }

        public DirtyList()
        {
            m_list = new List<T>();
            CreateDirtyList();
        }

        public DirtyList(int capacity)
        {
            if (capacity < 0)
            {
                throw new ArgumentOutOfRangeException("capacity");
            }
            m_list = new List<T>(capacity);
            CreateDirtyList();
        }

        public DirtyList(IEnumerable<T> collection)
        {
            if (collection == null)
            {
                throw new ArgumentNullException("collection");
            }
            m_list = new List<T>(collection);
            CreateDirtyList();
        }


        private void CreateDirtyList()
        {
            if (typeof(T).IsValueType)
            {
                // no dirty list needed.
                return;
            }
            m_dirtyList = new List<IPersistStatus>();
            // A list built from a collection starts with its own flag false, so it reads as dirty
            // only if a copied element already is.
            foreach (T value in m_list)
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
            foreach (T value in m_list)
            {
                if (value is IPersistStatus)
                {
                    m_dirtyList.Add((IPersistStatus)value);
                }
            }
        }

        private void AddToDirtyList(T item)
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

        private void RemoveFromDirtyList(T item)
        {
            if (m_dirtyList == null)
            {
                // no dirty list needed.
                return;
            }
            if (item is IPersistStatus)
            {
                m_dirtyList.Remove((IPersistStatus)item);
            }
        }

        public IList<T> AsReadOnly()
        {
            // Returns a read-only wrapper over the live inner list, so it reflects later changes
            // but cannot be used to make them.
            return m_list.AsReadOnly();
        }

        #region IPersistStatus members

        public bool IsDirty
        {
            get
            {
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
                foreach (var value in m_dirtyList)
                {
                    value.Clean();
                }
            }
            m_isDirty = false;
        }

        #endregion

        #region IList<T> members

        public int IndexOf(T item)
        {
            return m_list.IndexOf(item);
        }

        public void Insert(int index, T item)
        {
            m_list.Insert(index, item);
            AddToDirtyList(item);
            m_isDirty = true;
        }

        public void RemoveAt(int index)
        {
            // Reads the element first so the right one comes off the dirty list; an out-of-range
            // index throws here before anything changes.
            RemoveFromDirtyList(m_list[index]);
            m_list.RemoveAt(index);
            m_isDirty = true;
        }

        public T this[int index]
        {
            get
            {
                return m_list[index];
            }
            set
            {
                // An out-of-range index throws on this read, so assignment never appends. The flag
                // is set only when old and new differ by object.Equals, so assigning the same
                // reference back leaves the list clean.
                var oldItem = m_list[index];
                RemoveFromDirtyList(oldItem);
                m_list[index] = value;
                AddToDirtyList(value);

                if (!(object.Equals(oldItem, value)))
                {
                    m_isDirty = true;
                }
            }
        }

        #endregion

        #region Implementation of ICollection<T>

        public void Add(T item)
        {
            m_list.Add(item);
            AddToDirtyList(item);
            m_isDirty = true;
        }

        public void Clear()
        {
            m_list.Clear();
            ClearDirtyList();
            // Marks the list dirty even when it was already empty.
            m_isDirty = true;
        }

        public bool Contains(T item)
        {
            return m_list.Contains(item);
        }

        public void CopyTo(T[] array, int arrayIndex)
        {
            m_list.CopyTo(array, arrayIndex);
        }

        public int Count
        {
            get { return m_list.Count; }
        }

        public bool IsReadOnly
        {
            get
            {
                ICollection<T> list = m_list;
                if (list == null)
                {
                    throw new InvalidOperationException(string.Empty);
                }
                return list.IsReadOnly;
            }
        }

        public bool Remove(T item)
        {
            // Removes the first element equal to item under the default comparer. The dirty flag
            // changes only when something was actually removed.
            var removed = m_list.Remove(item);
            if (removed)
            {
                RemoveFromDirtyList(item);
                m_isDirty = true;
            }
            
            return removed;
        }

        #endregion

        #region Implementation of IEnumerable<T>

        public IEnumerator<T> GetEnumerator()
        {
            // Reads the inner list directly, so changing this list while enumerating throws as it
            // would for List<T>.
            return m_list.GetEnumerator();
        }

        #endregion

        #region Implementation of IEnumerable

        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return m_list.GetEnumerator();
        }

        #endregion

    }
}
