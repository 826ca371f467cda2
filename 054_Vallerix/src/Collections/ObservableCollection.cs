/*
 * Wraps a List<T> behind IList<T> so that each change, and each indexed read, is reported to
 * listeners. Every mutating member first updates the inner list, then calls a protected virtual
 * On* hook, then raises the matching public event with that same argument object. Handlers
 * therefore already see the new contents, and any change a hook makes to the argument is what
 * subscribers receive. IndexOf, Contains, CopyTo, Count and enumeration go straight to the list
 * and raise nothing.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Xml.Serialization;
using System.Xml.Schema;

namespace Vallerix.Collections
{
    // External use for: System.Collection.Generic.iList<T>
    /// <summary>
    /// Generic observable list class.
    /// Based on a Generic List, adding support for tracking changes by using events.
    /// </summary>
    public class ObservableCollection<T> : IList<T>
    {
        #region EventHandlerDeclarations
        public delegate void ItemModifiedEvent(object sender, ItemModifiedEventArgs<T> e);
        public delegate void ItemRetrievedEvent(object sender, ItemIndexEventArgs<T> e);
        public delegate void ListClearedEvent(object sender, EventArgs e);
        public delegate void ItemAddedEvent(object sender, ItemEventArgs<T> e);
        public delegate void ItemRemovedEvent(object sender, ItemEventArgs<T> e);
        public delegate void ItemRemovedAtEvent(object sender, ItemIndexEventArgs<T> e);
        #endregion

        #region EventDeclarations

        public event ItemModifiedEvent ItemModified;
        public event ItemRetrievedEvent ItemRetrieved;
        public event ListClearedEvent ListCleared;
        public event ItemAddedEvent ItemAdded;
        public event ItemRemovedEvent ItemRemoved;
        public event ItemRemovedAtEvent ItemRemovedAt;

        #endregion

        #region EventMethodDeclarations

        /// <summary>
        /// These hooks do nothing here; a subclass overrides them to react to changes, and each
        /// runs before its public event whether or not anyone has subscribed.
        /// </summary>
        protected virtual void OnItemModified(Object sender, ItemModifiedEventArgs<T> e) { }
        protected virtual void OnItemRetrieved(Object sender, ItemIndexEventArgs<T> e) { }
        protected virtual void OnListCleared(Object sender, EventArgs e) { }
        protected virtual void OnItemAdded(Object sender, ItemEventArgs<T> e) { }
        protected virtual void OnItemRemoved(Object sender, ItemEventArgs<T> e) { }
        protected virtual void OnItemRemovedAt(Object sender, ItemIndexEventArgs<T> e) { }

        #endregion

        #region IListMethods

        List<T> list;

        public ObservableCollection() { list = new List<T>(); }
        /// <summary>
        /// Copies the given items into a new list; no ItemAdded is raised for them.
        /// </summary>
        public ObservableCollection(IEnumerable<T> collection) { list = new List<T>(collection); }

        /// <summary>
        /// Returns a new array of the current items and raises no ItemRetrieved.
        /// </summary>
        public T[] ToArray()
        {
            return list.ToArray();
        }

        #region IList<T> Members

        public int IndexOf(T item)
        {
            return list.IndexOf(item);
        }

        /// <summary>
        /// Insertion is reported through ItemAdded, the same event as Add, and the argument carries
        /// only the value, so a handler cannot learn the position.
        /// </summary>
        public void Insert(int index, T item)
        {
            list.Insert(index, item);

            // fire event
            ItemEventArgs<T> e = new ItemEventArgs<T>{Value=item};
			OnItemAdded(this, e);
			if (ItemAdded != null) ItemAdded(this, e);
        }

        public void RemoveAt(int index)
        {
            // The value is read before removal so the event can report it; an index out of range
            // throws here, before the list changes and before any event.
            T valueLast = list[index];
            list.RemoveAt(index);

            // fire event 
            ItemIndexEventArgs<T> e = new ItemIndexEventArgs<T> { Index=index, Value=valueLast };
			OnItemRemovedAt(this, e);
			if (ItemRemovedAt != null) ItemRemovedAt(this, e);
        }

        /// <summary>
        /// The getter raises ItemRetrieved on every indexed read, while foreach over GetEnumerator
        /// reads the list directly and raises nothing.
        /// </summary>
        public T this[int index]
        {
            get
            {
                T value = list[index];

                // fire event
                ItemIndexEventArgs<T> e = new ItemIndexEventArgs<T>{ Index=index, Value=value };
				OnItemRetrieved(this, e);
				if (ItemRetrieved != null) ItemRetrieved(this, e);

                return value;
            }
            set
            {
                T valueLast = list[index];
                // The static object.Equals decides whether anything changed: with items [1, 2],
                // setting [0] = 1 writes nothing and raises nothing, while [0] = 5 stores 5 and
                // raises ItemModified with Index 0, ValuePrevious 1 and ValueNew 5.
                if (!Equals(valueLast, value))
                {
                    list[index] = value;

                    // fire event 
                    ItemModifiedEventArgs<T> e = new ItemModifiedEventArgs<T>{ Index=index, ValueNew=value, ValuePrevious=valueLast };
					OnItemModified(this, e);
					if (ItemModified != null) ItemModified(this, e);
                }
            }
        }

        #endregion
        #region ICollection<T> Members

        public void Add(T item)
        {
            list.Add(item);
            // fire event
            ItemEventArgs<T> e = new ItemEventArgs<T> { Value=item };
			OnItemAdded(this, e);
			if (ItemAdded != null) ItemAdded(this, e);
        }

        /// <summary>
        /// Clearing an empty collection runs neither the hook nor ListCleared, and the plain
        /// EventArgs does not say which items were removed.
        /// </summary>
        public void Clear()
        {
            // fire events
            if (list.Count > 0)
            {
                list.Clear();
                EventArgs e = new EventArgs();
				OnListCleared(this, e);
				if (ListCleared != null) ListCleared(this, e);
            }
        }

        public bool Contains(T item)
        {
            return list.Contains(item);
        }

        public void CopyTo(T[] array, int arrayIndex)
        {
            list.CopyTo(array, arrayIndex);
        }

        public int Count
        {
            get { return list.Count; }
        }

        public bool IsReadOnly
        {
            get { return false; }
        }

        /// <summary>
        /// List.Remove drops only the first equal item; OnItemRemoved runs whether or not a match
        /// was found, while the ItemRemoved event is raised only when one was removed.
        /// </summary>
        public bool Remove(T item)
        {
            bool ret = list.Remove(item);

            // fire event
            ItemEventArgs<T> e = new ItemEventArgs<T>{ Value=item };
			OnItemRemoved(this, e);
			if (ret && ItemRemoved != null) ItemRemoved(this, e);

            return ret;
        }

        #endregion
        #region IEnumerable<T> Members

        /// <summary>
        /// Returns the inner list's enumerator, so changing the collection during a foreach makes
        /// the next step throw, as with List&lt;T&gt;.
        /// </summary>
        public IEnumerator<T> GetEnumerator()
        {
            return list.GetEnumerator();
        }

        #endregion
        #region IEnumerable Members

        IEnumerator IEnumerable.GetEnumerator()
        {
            return list.GetEnumerator();
        }

        #endregion
 
        #endregion

    }

    /// <summary>
    /// Defines an container class for holding an event's context values.
    /// </summary>
    /// <typeparam name="TValue">The type of the value.</typeparam>
    public class ItemEventArgs<TValue>
    {
        #region Properties
        /// <summary>
        /// Get or set the value for this event argument.
        /// </summary>
        public TValue Value { get; set; }
        #endregion
    }

    /// <summary>
    /// Carries position and value for ItemRetrieved and ItemRemovedAt; for RemoveAt the index is
    /// where the item stood before removal.
    /// </summary>
    public class ItemIndexEventArgs<TValue>
    {
        #region Properties
        /// <summary>
        /// Get or set the value for this event argument.
        /// </summary> 
        public TValue Value { get; set; }
        public int Index { get; set; }
        #endregion
    }

    /// <summary>
    /// Carries both values of an indexer write; it is raised only when they differ by
    /// object.Equals.
    /// </summary>
    public class ItemModifiedEventArgs<TValue>
    {
        #region Properties
        /// <summary>
        /// Get or set the value for this event argument.
        /// </summary> 
        public TValue ValueNew { get; set; }
        public TValue ValuePrevious { get; set; }
        public int Index { get; set; }
        #endregion
    } 
}
