using System;
using System.Collections;
using System.Collections.Generic;
using System.Xml;
using System.Xml.Serialization;
using System.Xml.Schema;

namespace Vallerix.Cmm.Server.Interface
{
    /// <summary>
    /// Dictionary that keeps insertion order in a parallel key list and can be read and written as
    /// XML through IXmlSerializable.
    /// </summary>
    public class DictionarySerializable<TKey, TValue> : IXmlSerializable
    {
        /// <summary>
        /// The data and keys collections must always hold the same keys; Add and the indexer add to both.
        /// </summary>
        Dictionary<TKey, TValue> data = new Dictionary<TKey, TValue>();
        List<TKey> keys = new List<TKey>();
        
        public int Count {
            get { return data.Count; }
        }
 
        public IList<TKey> Keys {
            // Returns a copy, so callers cannot change the order list.
            get { return new List<TKey>(keys); } 
        }
 
        public IList<TValue> Values {
            get {
                List<TValue> values = new List<TValue>();
                foreach (TKey key in keys) {
                    values.Add(data[key]);
                } 
                return values;               
            }     
        } 
 
        public TValue this[TKey key] 
        {
            get { return data[key]; }
            // The indexer setter also appends a new key to the order list, so it shows in
            // Keys, Values and WriteXml.
            set { if (!data.ContainsKey(key)) keys.Add(key); data[key] = value; }
        }
 
        public void Add(TKey key, TValue value)
        {
            // Adding first to data makes a duplicate key throw before the order list is touched.
            data.Add(key, value);
            keys.Add(key);        
        } 
 
        public virtual void Clear()
        {
          foreach (TKey key in keys) {
            data.Remove(key);
          }
          keys.Clear();
        }
 
        public bool ContainsKey(TKey key)
        {
            return data.ContainsKey(key);
        }

        public virtual bool Remove(TKey key)
        { 
            // Short-circuit: if the key is absent from data, the order list is left untouched.
            return data.Remove(key) && keys.Remove(key);          
        }

        // Description:  Return schema (not used).
        public XmlSchema GetSchema() {
            return null;
        }

        // Description:  Deserialize a type derived from object.
        public void ReadXml(XmlReader reader) {
            // Deserialize the key type.
            XmlSerializer keySerializer = new XmlSerializer(typeof(TKey));

            // Remember if it was empty before reading.
            bool nodeWasEmpty = reader.IsEmptyElement;

            // Read.
            reader.Read();
            
            // If empty, exit.
            if (nodeWasEmpty)
                return;

            // Each item is laid out as item/key/value, and the value holds a wrapper element named
            // after the type's namespace, then the type element.
            while (reader.NodeType != XmlNodeType.EndElement)
            {
              // Open the item element.
              reader.ReadStartElement("item");
              // Open the key element.
              reader.ReadStartElement("key");
              TKey key = (TKey)keySerializer.Deserialize(reader);
              // Close the key element.
              reader.ReadEndElement();

            
              // Open the value element.
              reader.ReadStartElement("value");

              // The wrapper element name is the value type's namespace, as written by WriteXml.
              string typeName = reader.Name;
              reader.ReadStartElement(typeName);
              string propound = reader.Name;

              // The runtime type is rebuilt from namespace plus element name; unresolvable types
              // fall back to TValue.
              Type type = Type.GetType(typeName + '.' + propound);       
              if (type == null)
                type = typeof(TValue);            

              Type valueType;
              XmlSerializer valueSerializer;
              // The root name must match the element name just read, or Deserialize fails.
              XmlRootAttribute xRoot = new XmlRootAttribute();
              xRoot.ElementName = type.Name;

              valueType = type;
              valueSerializer = new XmlSerializer(valueType, xRoot);
                    
              TValue value = (TValue)valueSerializer.Deserialize(reader);
              reader.ReadEndElement();

              // Close the value element.
              reader.ReadEndElement();

              // Add to dictionary.
              Add(key, value);

              // Close the item element.
              reader.ReadEndElement();
              // Closes one more element than were opened in this item, so the layout must match
              // exactly.
              reader.ReadEndElement();

              // Move to next element.
              reader.MoveToContent();
            } // Still need to Read End Element of Dictionary Collection Node in order to not leave
           // the collection unfinished and start reading the next property.
           reader.ReadEndElement();

        }
        
        // Description:  Serialize a type derived from object.
        public void WriteXml(XmlWriter writer) {            
            // Create an XmlSerializer for the key.
            XmlSerializer keySerializer = new XmlSerializer(typeof(TKey));
            
            // Iterates over a copy of the ordered keys, so output follows insertion order.
            foreach (TKey key in Keys) {
              // Open the item element.
              writer.WriteStartElement("item");
              // Open the key element.
              writer.WriteStartElement("key");
              // Write the key.
              keySerializer.Serialize(writer, key);
              // Close the key element.
              writer.WriteEndElement();

              // Open the value element.
              writer.WriteStartElement("value");
              // Get the current value.
              TValue value = this[key];
              // Serializes with the runtime type so derived values keep their own members.
              Type values = value.GetType();

             //Serialize a type derived from complex Propetry Type 
             XmlRootAttribute xRoot = new XmlRootAttribute();
             // The namespace becomes the wrapper element; ReadXml relies on this to find the type.
             xRoot.ElementName = value.GetType().Namespace;            
             XmlSerializer valueSerializer = new XmlSerializer(values, xRoot);

              //Serialize the value.
              valueSerializer.Serialize(writer, value);
              // Close the value element.
              writer.WriteEndElement();

              // Close the item element.
              writer.WriteEndElement();
            }
        }
    }
}
