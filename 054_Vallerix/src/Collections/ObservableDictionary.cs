/*
 * Wraps a Dictionary<K, T> behind IDictionary<K, T>, reporting additions, removals, value changes,
 * clearing and indexed reads, and reading and writing its entries as XML. Each change goes to the
 * inner dictionary first, then to a protected virtual On* hook, then to the public event with the
 * same argument object. The indexer setter routes a new key through Add, so adding by index and by
 * Add raise the same event. The XML methods use the inner dictionary directly and raise no events.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Xml.Serialization;
using System.Xml;
using System.Xml.Schema;

namespace Vallerix.Collections
{
    /// <summary>
    /// Generic observable dictionary class.
    /// Based on a Generic Dictionary, adding support for tracking changes by using events.
    /// </summary>
    [XmlRoot("dictionary")]
    public class ObservableDictionary<K, T> : IDictionary<K, T> , IXmlSerializable
    {
        #region EventHandlerDeclarations

        public delegate void KeyModifiedEvent(Object sender, KeyModifiedEventArgs<K, T> e);
        public delegate void KeyRetrievedEvent(Object sender, KeyEventArgs<K, T> e);
        public delegate void ListClearedEvent(Object sender, EventArgs e);
        public delegate void KeyAddedEvent(Object sender, KeyEventArgs<K, T> e);
        public delegate void KeyRemovedEvent(Object sender, KeyEventArgs<K, T> e);

        #endregion

        #region EventDeclarations

        public event KeyModifiedEvent KeyModified;
        public event KeyRetrievedEvent KeyRetrieved;
        public event ListClearedEvent ListCleared;
        public event KeyAddedEvent KeyAdded;
        public event KeyRemovedEvent KeyRemoved;

        #endregion

        #region EventMethodDeclarations

        /// <summary>
        /// Empty hooks for subclasses; each runs just before its public event, even when no handler
        /// is attached.
        /// </summary>
        protected virtual void OnKeyModified(Object sender, KeyModifiedEventArgs<K, T> e) { }
        protected virtual void OnKeyRetrieved(Object sender, KeyEventArgs<K, T> e) { }
        protected virtual void OnListCleared(Object sender, EventArgs e) { }
        protected virtual void OnKeyAdded(Object sender, KeyEventArgs<K, T> e) { }
        protected virtual void OnKeyRemoved(Object sender, KeyEventArgs<K, T> e) { }

        #endregion


        #region IListMethods

        Dictionary<K, T> dict = new Dictionary<K, T>();
        public ObservableDictionary() { }

        #region IDictionary<T> Members

        public void Add(K key, T value)
        {
            // Dictionary.Add throws on a duplicate key, so in that case no hook or event runs and
            // the existing value stays.
            dict.Add(key, value);

            // fire event
            KeyEventArgs<K,T> e = new KeyEventArgs<K,T>{ Key=key, Value=value };
			OnKeyAdded(this, e);
			if (KeyAdded != null) KeyAdded(this, e);
        }

        public bool ContainsKey(K key)
        {
            return dict.ContainsKey(key);
        }

        /// <summary>
        /// Keys and Values return the inner dictionary's own collections, which follow later
        /// changes and cannot be edited through them.
        /// </summary>
        public ICollection<K> Keys
        {
            get { return dict.Keys; }
        }

        public bool Remove(K key)
        {
            bool ret = false;
            // The key is looked up first so the removed value can be put in the event; a missing
            // key returns false and runs neither hook nor event.
            if (dict.ContainsKey(key))
            {
                T value = dict[key];

                ret = dict.Remove(key);

                // fire event
                KeyEventArgs<K, T> e = new KeyEventArgs<K, T> { Key = key, Value = value };
			    OnKeyRemoved(this, e);
			    if (ret && KeyRemoved != null) KeyRemoved(this, e);
            }

            return ret;
        }

        public bool TryGetValue(K key, out T value)
        {
            return dict.TryGetValue(key, out value);
        }

        public ICollection<T> Values
        {
            get { return dict.Values; }
        }

        public T this[K key]
        {
            get
            {
                // A missing key throws KeyNotFoundException here before any event; TryGetValue and
                // enumeration read without raising KeyRetrieved.
                T value = dict[key];


                // fire event
                KeyEventArgs<K, T> e = new KeyEventArgs<K, T> { Key = key, Value = value };
				OnKeyRetrieved(this, e);
				if (KeyRetrieved != null) KeyRetrieved(this, e);

                return value;
            }
            set
            {
                // A new key goes through Add, which raises KeyAdded; the value then read back
                // equals the one being set, so KeyModified is skipped, and setting d["a"] = 1 on
                // an empty dictionary raises only KeyAdded.
                if (!dict.ContainsKey(key))
                    Add(key, value);

                T valueLast = dict[key];
                // For an existing key object.Equals decides: with "a" mapped to 1, setting 1 again
                // does nothing, while setting 2 stores it and raises KeyModified with
                // PreviousValue 1 and NewValue 2.
                if (!Equals(valueLast, value))
                {
                    dict[key] = value;

                    // fire event 
                    KeyModifiedEventArgs<K, T> e = new KeyModifiedEventArgs<K,T> { Key=key, NewValue=value, PreviousValue=valueLast };
					OnKeyModified(this, e);
					if (KeyModified != null) KeyModified(this, e);
                }
            }
        }

        #endregion
        #region ICollection<T> Members

        public void Add(KeyValuePair<K, T> item)
        {
            Add(item.Key, item.Value);
        }

        /// <summary>
        /// Only a non-empty dictionary is cleared and reported; ListCleared carries no list of the
        /// removed entries.
        /// </summary>
        public void Clear()
        {
            // fire events
            if (dict.Keys.Count > 0)
            {
                dict.Clear();
                EventArgs e = new EventArgs();
				OnListCleared(this, e);
				if (ListCleared != null) ListCleared(this, e);
            }
        }

        /// <summary>
        /// Only the key is compared, so a pair with a present key and a different value still
        /// counts as contained.
        /// </summary>
        public bool Contains(KeyValuePair<K, T> item)
        {
            return ContainsKey(item.Key);
        }

        public void CopyTo(KeyValuePair<K, T>[] array, int arrayIndex)
        {
            ((ICollection<KeyValuePair<K, T>>)dict).CopyTo(array, arrayIndex);
        }

        public int Count
        {
            get { return dict.Count; }
        }

        public bool IsReadOnly
        {
            get { return false; }
        }

        /// <summary>
        /// Removes by key alone, whatever value the pair holds, raising KeyRemoved through
        /// Remove(K).
        /// </summary>
        public bool Remove(KeyValuePair<K, T> item)
        {
            return Remove(item.Key);
        }

        #endregion
        #region IEnumerable<T> Members

        public IEnumerator<KeyValuePair<K, T>> GetEnumerator()
        {
            return dict.GetEnumerator();
        }

        #endregion
        #region IEnumerable Members

        IEnumerator IEnumerable.GetEnumerator()
        {
            return dict.GetEnumerator();
        }

        #endregion
        #region IXmlSerializable Members

        public XmlSchema GetSchema() { return null; }

        /// <summary>
        /// Expects a wrapper element holding item elements, each with a key and a value element
        /// whose contents the K and T serializers read; entries are added to whatever the
        /// dictionary already holds.
        /// </summary>
        public void ReadXml(XmlReader reader)
        {
            XmlSerializer keySerializer = new XmlSerializer(typeof(K));
            XmlSerializer valueSerializer = new XmlSerializer(typeof(T));

            // The empty-element flag must be taken before Read moves past the start tag; an empty
            // wrapper such as <dictionary/> has no end tag, so the method stops after that Read.
            bool wasEmpty = reader.IsEmptyElement;
            reader.Read();

            if (wasEmpty) return;

            while (reader.NodeType != System.Xml.XmlNodeType.EndElement)
            {

                reader.ReadStartElement("item");

                reader.ReadStartElement("key");
                K key = (K)keySerializer.Deserialize(reader);
                reader.ReadEndElement();

                reader.ReadStartElement("value");
                T value = (T)valueSerializer.Deserialize(reader);
                reader.ReadEndElement();

                // Entries go straight into the inner dictionary, so reading raises no KeyAdded,
                // and a key repeated in the XML makes Dictionary.Add throw.
                dict.Add(key, value);

                reader.ReadEndElement();
                // MoveToContent skips whitespace so the loop test sees either the next item start
                // or the wrapper's end tag.
                reader.MoveToContent();
            }
            // Consumes the wrapper's end tag, leaving the reader after this dictionary.
            reader.ReadEndElement();
        }

        /// <summary>
        /// Writes only the item elements, in the inner dictionary's enumeration order and reading
        /// values without raising KeyRetrieved; the wrapper element around them is written by the
        /// caller, as IXmlSerializable requires.
        /// </summary>
        public void WriteXml(XmlWriter writer)
        {
            XmlSerializer keySerializer = new XmlSerializer(typeof(K));
            XmlSerializer valueSerializer = new XmlSerializer(typeof(T));

            foreach (K key in dict.Keys)
            {
                writer.WriteStartElement("item");

                writer.WriteStartElement("key");
                keySerializer.Serialize(writer, key);
                writer.WriteEndElement();

                writer.WriteStartElement("value");
                T value = dict[key];
                valueSerializer.Serialize(writer, value);
                writer.WriteEndElement();

                writer.WriteEndElement();
            }
        }
        #endregion
        #endregion

    }

    public class KeyEventArgs<TKey, TValue>
    {
        #region Properties
        /// <summary>
        /// Get or set the value for this event argument.
        /// </summary>
        public TValue Value { get; set; }
        public TKey Key { get; set; }
        #endregion
    }

    /// <summary>
    /// Argument for KeyModified, raised only when an indexer write changes the value of an existing
    /// key.
    /// </summary>
    public class KeyModifiedEventArgs<TKey, TValue>
    {
        #region Properties
        /// <summary>
        /// Get or set the value for this event argument.
        /// </summary> 
        public TValue NewValue { get; set; }
        public TValue PreviousValue { get; set; }
        public TKey Key { get; set; }
        #endregion
    }  
}
