using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using Meltazo.Calibration.Utility;

namespace Meltazo.Calibration
{
    /// <summary>
    /// A dictionary made of a key-value pair, where the key represents the name of the device version and the value is the version number.
    /// </summary>
    /// <remarks>
    /// This type is thread safe when accessed as read only.
    /// </remarks>
    [Serializable]
    public sealed class VersionInfoDictionary : IDictionary<string, Version>
    {
        /// <summary>
        /// Backing store; every public member forwards here after its own null checks, so no null
        /// key or null version is ever stored through this type's add or set paths.
        /// </summary>
        private Dictionary<string, Version> m_versionInfo;

        /// <summary>
        /// Starts empty; versions are added later through Add or the indexer.
        /// </summary>
        public VersionInfoDictionary()
        {
            m_versionInfo = new Dictionary<string, Version>();
        }

        /// <param name="versions">
        /// An instance of <see cref="IDictionary{TKey,TValue}"/> with a version name as the key and a version of the device as the value.
        /// Guaranteed not to be null.
        /// </param>
        public VersionInfoDictionary(IDictionary<string, Version> versions)
        {
            // The copy constructor throws up front rather than letting the Dictionary constructor
            // fail later with a less specific message.
            if (versions == null)
            {
                throw new ArgumentNullException("versions");
            }

            // Copies the entries, so later changes to the caller's dictionary do not show here.
            // Duplicate keys cannot arise because the source is already a dictionary; null
            // versions in the source are copied as they are.
            m_versionInfo = new Dictionary<string, Version>(versions);
        }

        /// <summary>
        /// Exposes the explicit ICollection&lt;KeyValuePair&gt; members of Dictionary, which are
        /// needed for pair-based Add, Contains, Remove and CopyTo.
        /// </summary>
        private ICollection<KeyValuePair<string, Version>> Collection
        {
            get
            {
                return m_versionInfo;
            }
        }

        /// <summary>
        ///  Adds the version to the version info dictionary.
        /// </summary>
        /// <param name="key">
        ///  The key of the element to add. Guaranteed not to be null.
        /// </param>
        /// <param name="value">
        ///  The value of the element to add.
        /// </param>
        /// <exception cref="System.ArgumentException">
        ///  An element with the same key already exists in the <see cref="System.Collections.Generic.IDictionary{TKey,TValue}"/>.
        /// </exception>
        /// <exception cref="System.ArgumentNullException">
        ///   <paramref name="key"/> is null.
        ///   <para>-or-</para>
        ///   <paramref name="value"/> is null.
        /// </exception>
        /// <seealso cref="M:Dictionary&lt;TKey,TValue&gt;.Add"/>
        public void Add(string key, Version value)
        {
            // Both checks run before the Add call, so a rejected call leaves the dictionary
            // unchanged.
            if (key == null)
            {
                throw new ArgumentNullException("key");
            }

            if (value == null)
            {
                throw new ArgumentNullException("value");
            }

            // Throws ArgumentException if the version name already exists; use the indexer to
            // replace an existing entry.
            m_versionInfo.Add(key, value);
        }

        /// <summary>
        ///  Determines whether the version name is contained in the dictionary.
        /// </summary>
        /// <param name="key">
        ///  The key to check contains a value in the dictionary. Guaranteed not to be null.
        /// </param>
        /// <returns>
        ///  <value>
        ///   <c>true</c> if the dictionary contains the version name; otherwise, <c>false</c>.
        ///  </value>
        /// </returns>
        /// <seealso cref="M:Dictionary&lt;TKey,TValue&gt;.ContainsKey"/>
        /// <exception cref="System.ArgumentNullException">
        ///  <paramref name="key"/> is null.
        /// </exception>
        public bool ContainsKey(string key)
        {
            // Dictionary would throw for a null key anyway; the explicit check keeps the parameter
            // name in the exception.
            if (key == null)
            {
                throw new ArgumentNullException("key");
            }

            return m_versionInfo.ContainsKey(key);
        }

        /// <summary>
        ///  Gets an <see cref="System.Collections.Generic.ICollection&lt;TValue&gt;"/> containing the version names.
        /// </summary>
        public ICollection<string> Keys
        {
            get
            {
                // A live view of the keys; it reflects later adds and removes.
                return m_versionInfo.Keys;
            }
        }

        /// <summary>
        ///  Removes the value with the specified key.
        /// </summary>
        /// <param name="key">
        ///  The key of the item to remove. Guaranteed not to be null.
        /// </param>
        /// <returns>
        ///  true if the element is successfully removed; otherwise, false.
        /// </returns>
        /// <seealso cref="M:Dictionary&lt;TKey,TValue&gt;.Remove"/>
        /// <exception cref="System.ArgumentNullException">
        ///  <paramref name="key"/> is null.
        /// </exception>
        public bool Remove(string key)
        {
            if (key == null)
            {
                throw new ArgumentNullException("key");
            }

            // Returns false, without throwing, when the name is absent.
            return m_versionInfo.Remove(key);
        }

        /// <summary>
        ///  Get the value associated with the specified key.
        /// </summary>
        /// <param name="key">
        ///  The key whose value to get. Guaranteed not to be null.
        /// </param>
        /// <param name="value">
        ///  When this method returns, the value associated with the specified key, if the key is found; otherwise, the default value for the type of the value parameter.
        ///  This parameter is passed uninitialized.
        /// </param>
        /// <returns>
        ///  true if the dictionary contains an element with the specified key; otherwise, false.
        /// </returns>
        /// <exception cref="System.ArgumentNullException">
        ///  <paramref name="key"/> is null.
        /// </exception>
        /// <seealso cref="M:Dictionary&lt;TKey,TValue&gt;.TryGetValue"/>
        public bool TryGetValue(string key, out Version value)
        {
            if (key == null)
            {
                throw new ArgumentNullException("key");
            }

            // On a miss, value is set to null, because Version is a reference type.
            return m_versionInfo.TryGetValue(key, out value);
        }

        /// <summary>
        ///  Gets an <see cref="System.Collections.Generic.ICollection&lt;TValue&gt;"/> containing the versions.
        /// </summary>
        public ICollection<Version> Values
        {
            get
            {
                // A live view of the values, like Keys.
                return m_versionInfo.Values;
            }
        }

        /// <summary>
        ///  Gets or sets the versions associated with the specified version name.
        /// </summary>
        /// <param name="key">
        ///  The version name of the value to get or set. Guaranteed not to be null.
        /// </param>
        /// <returns>
        ///  The version associated with the specified version name. The version is not guaranteed to be null.
        /// </returns>
        /// <exception cref="System.Collections.Generic.KeyNotFoundException">
        ///  The property is retrieved and key does not exist in the version dictionary.
        /// </exception>
        /// <exception cref="System.ArgumentNullException">
        ///   <paramref name="key"/> is null.
        ///   <para>-or-</para>
        ///   the property is set and <paramref name="value"/> is null.
        /// </exception>
        /// <seealso cref="P:Dictionary&lt;TKey,TValue&gt;.Item[]"/>
        public Version this[string key]
        {
            get
            {
                if (key == null)
                {
                    throw new ArgumentNullException("key");
                }

                // Throws KeyNotFoundException for an unknown name; use TryGetValue when the name
                // may be absent.
                return m_versionInfo[key];
            }
            set
            {
                if (key == null)
                {
                    throw new ArgumentNullException("key");
                }
                if (value == null)
                {
                    throw new ArgumentNullException("value");
                }
                // Replaces any existing version under the same name instead of throwing, unlike
                // Add.
                m_versionInfo[key] = value;
            }
        }

        /// <summary>
        ///  Adds an key-value pair to the version info dictionary.
        /// </summary>
        /// <param name="item">
        ///  The key/value pair to add.
        /// </param>
        /// <exception cref="System.ArgumentException">
        ///  <paramref name="item"/>'s key already exists in the version info dictionary.
        /// </exception>
        /// <exception cref="System.ArgumentNullException">
        ///  <paramref name="item"/>'s key or value is null.
        /// </exception>
        /// <seealso cref="M:Dictionary&lt;TKey,TValue&gt;.Add"/>
        public void Add(KeyValuePair<string, Version> item)
        {
            // Both failures report the parameter name "item", because the pair itself is the
            // argument.
            if (item.Key == null)
            {
                throw new ArgumentNullException("item");
            }

            if (item.Value == null)
            {
                throw new ArgumentNullException("item");
            }

            // Goes through the pair interface so that a duplicate key still throws
            // ArgumentException.
            Collection.Add(item);
        }

        /// <summary>
        ///  Removes all elements from the version info dictionary.
        /// </summary>
        /// <seealso cref="M:Dictionary&lt;TKey,TValue&gt;.Clear"/>
        public void Clear()
        {
            m_versionInfo.Clear();
        }

        /// <summary>
        ///  Determines whether the version info dictionary contains a specific value.
        /// </summary>
        /// <param name="item">
        ///  The key/value pair to locate in the version info dictionary.
        /// </param>
        /// <returns>
        ///  <value>
        ///   <c>true</c> if <paramref name="item"/> is found in the version info dictionary; otherwise, <c>false</c>.
        ///  </value>
        /// </returns>
        /// <seealso cref="M:Dictionary&lt;TKey,TValue&gt;.ContainsKey"/>
        /// <exception cref="System.ArgumentNullException">
        ///  <paramref name="item"/>'s key is null.
        /// </exception>
        public bool Contains(KeyValuePair<string, Version> item)
        {
            if (item.Key == null)
            {
                throw new ArgumentNullException("item");
            }

            // Matches only when the key exists and the stored Version equals item.Value.
            return Collection.Contains(item);
        }

        /// <summary>
        ///  Copies the elements of the dictionary to an array, starting at a particular Array index.
        /// </summary>
        /// <param name="array">
        ///  The one-dimensional Array that is the destination of the elements copied from dictionary.
        ///  Guaranteed not to be null.
        /// </param>
        /// <param name="arrayIndex">
        ///  The zero-based index in <paramref name="array"/> at which copying begins.
        ///  Is greater than or equal to zero and less than the length of <paramref name="array"/>.
        /// </param>
        /// <exception cref="System.ArgumentException">
        ///  <paramref name="arrayIndex"/> is less than 0.
        ///  <para>-or-</para>
        ///  The number of elements in the source dictionary is greater than the available space from arrayIndex to the end of the destination array.
        /// </exception>
        public void CopyTo(KeyValuePair<string, Version>[] array, int arrayIndex)
        {
            if (array == null)
            {
                throw new ArgumentNullException("array");
            }

            // The checks run in this order: null array, then negative index, then an index past
            // the end.
            if (arrayIndex < 0)
            {
                throw new ArgumentException(Properties.Resources.ArgumentOutOfRange_NeedNonNegNum, "arrayIndex");
            }

            // Rejects arrayIndex equal to array.Length even when the dictionary is empty, which is
            // stricter than the underlying CopyTo.
            if (arrayIndex >= array.Length)
            {
                throw new ArgumentException(Properties.Resources.Argument_InvalidOffLen, "arrayIndex");
            }

            // Still throws if the remaining space from arrayIndex is too small for Count entries.
            Collection.CopyTo(array, arrayIndex);
        }

        /// <summary>
        ///  Gets a value indicating whether the instance of <see cref="VersionInfoDictionary"/> is read-only.
        /// </summary>
        public bool IsReadOnly
        {
            get
            {
                // Always false; mutation is allowed, and the read-only thread safety holds only
                // while no caller writes.
                return false;
            }
        }

        /// <summary>
        ///  Gets the number of elements in the dictionary.
        /// </summary>
        public int Count
        {
            get
            {
                return m_versionInfo.Count;
            }
        }

        /// <summary>
        ///  Removes the first occurrence of a specific value from the version info dictionary.
        /// </summary>
        /// <param name="item">
        ///  The key/value pair to remove from the dictionary.
        /// </param>
        /// <returns>
        ///  true if <paramref name="item"/> was successfully removed from the dictionary; otherwise, false.
        ///  This method also returns false if <paramref name="item"/> is not found in the original dictionary.
        /// </returns>
        /// <seealso cref="M:Dictionary&lt;TKey,TValue&gt;.Remove"/>
        /// <exception cref="System.ArgumentNullException">
        ///  <paramref name="item"/>'s key is null.
        /// </exception>
        public bool Remove(KeyValuePair<string, Version> item)
        {
            if (item.Key == null)
            {
                throw new ArgumentNullException("item");
            }

            // Removes the entry only when both the key and the version match.
            return Collection.Remove(item);
        }

        // Explicit interface implementation required.
        IEnumerator<KeyValuePair<string, Version>> IEnumerable<KeyValuePair<string, Version>>.GetEnumerator()
        {
            // Both enumerators use the Dictionary enumerator, which throws if the dictionary is
            // modified during enumeration.
            return m_versionInfo.GetEnumerator();
        }

        // Explicit interface implementation required.
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            return m_versionInfo.GetEnumerator();
        }
    }
}
