using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Text;
using Meltazo.Calibration.Properties;
using Meltazo.Calibration.Utility;

namespace Meltazo.Calibration.Sensors
{
    /// <summary>
    /// A collection of environmental readings.
    /// </summary>
    /// <remarks>
    /// Typically, last time tag is added as one of the fields in this structure whenever measurements are retrieved from the device.
    /// </remarks>
    /// <seealso cref="IDictionary{TKey,TValue}"/>
    [Serializable]
    public class EnvironmentalRecord : IDictionary<string, SensorReading>
    {
        /// <summary>
        /// All the readings.
        /// </summary>
        private Dictionary<string, SensorReading> m_readings;

        /// <summary>
        /// Starts empty, so each named property below throws NotSupportedException until its
        /// reading is added.
        /// </summary>
        public EnvironmentalRecord() : base()
        {
            m_readings = new Dictionary<string, SensorReading>();
        }

        /// <summary>
        /// A null readings argument throws NullReferenceException at the loop, not
        /// ArgumentNullException.
        /// </summary>
        public EnvironmentalRecord(IDictionary<string, SensorReading> readings)
            : base()
        {
            // Every value is checked before anything is copied, so a null reading rejects the
            // whole input and leaves no partial record.
            foreach (SensorReading reading in readings.Values)
            {
                if (reading == null)
                {
                    throw new ArgumentException(Resources.Argument_CollectionContainsNulls, "readings");
                }
            }
            // The entries are copied; later changes to the caller's dictionary are not seen here.
            m_readings = new Dictionary<string, SensorReading>(readings);
        }

        /// <summary>
        /// Shortcut to the entry keyed by SensorNames.AirTemperature.
        /// </summary>
        public SensorReading AirTemperature
        {
            get
            {
                // A missing entry throws NotSupportedException instead of KeyNotFoundException,
                // which signals that the device did not report this quantity.
                if (!m_readings.ContainsKey(SensorNames.AirTemperature))
                {
                    throw new NotSupportedException();
                }

                return m_readings[SensorNames.AirTemperature];
            }
            set
            {
                if (value == null)
                {
                    throw new ArgumentNullException();
                }
                // Adds the entry if it is absent and replaces it if present; the setter never
                // throws for an existing key.
                m_readings[SensorNames.AirTemperature] = value;
            }
        }

        /// <summary>
        /// Same pattern as AirTemperature, keyed by SensorNames.AirPressure.
        /// </summary>
        public SensorReading AirPressure
        {
            get
            {
                if (!m_readings.ContainsKey(SensorNames.AirPressure))
                {
                    throw new NotSupportedException();
                }

                return m_readings[SensorNames.AirPressure];
            }
            set
            {
                if (value == null)
                {
                    throw new ArgumentNullException();
                }
                m_readings[SensorNames.AirPressure] = value;
            }
        }

        /// <summary>
        /// Same pattern, keyed by SensorNames.AirHumidity.
        /// </summary>
        public SensorReading AirHumidity
        {
            get
            {
                if (!m_readings.ContainsKey(SensorNames.AirHumidity))
                {
                    throw new NotSupportedException();
                }
                return m_readings[SensorNames.AirHumidity];
            }
            set
            {
                if (value == null)
                {
                    throw new ArgumentNullException();
                }
                m_readings[SensorNames.AirHumidity] = value;
            }
        }

        /// <summary>
        /// Same pattern, keyed by SensorNames.PartialPressureOfWaterVapor.
        /// </summary>
        public SensorReading PartialPressureOfWaterVapor
        {
            get
            {
                if (!m_readings.ContainsKey(SensorNames.PartialPressureOfWaterVapor))
                {
                    throw new NotSupportedException();
                }
                return m_readings[SensorNames.PartialPressureOfWaterVapor];
            }
            set
            {
                if (value == null)
                {
                    throw new ArgumentNullException();
                }
                m_readings[SensorNames.PartialPressureOfWaterVapor] = value;
            }
        }

        /// <summary>
        /// True only when every stored reading is valid. An empty record is valid, because the loop
        /// never runs.
        /// </summary>
        public bool Valid
        {
            get
            {
                bool valid = true;

                // A null reading stored through Add or the indexer would throw
                // NullReferenceException here.
                foreach (SensorReading reading in m_readings.Values)
                {
                    // Once false, valid stays false; the loop does not stop early, so every
                    // reading is still visited.
                    valid = reading.Valid ? valid : false;
                }

                return valid;
            }
        }

        /// <summary>
        /// One "name: reading" block per entry, in dictionary enumeration order, each followed by a
        /// newline.
        /// </summary>
        public override string ToString()
        {
            StringBuilder stringBuilder = new StringBuilder();

            foreach (string key in m_readings.Keys)
            {
                // A multi-line SensorReading.ToString continues directly after the key.
                stringBuilder.Append(key + ": " + m_readings[key].ToString());
                stringBuilder.Append(Environment.NewLine);
            }

            return stringBuilder.ToString();
        }

        #region IDictionary<string,SensorReadingValue> Members

        /// <summary>
        /// Adds a sensor reading associated with the specified name to the record.
        /// </summary>
        /// <param name="key">
        /// The name.
        /// </param>
        /// <param name="value">
        /// The value.
        /// </param>
        /// <exception cref="ArgumentException">
        /// <paramref name="key"/> already exists within the record.
        /// </exception>
        /// <exception cref="ArgumentNullException">
        /// <paramref name="key"/> is null.
        /// </exception>
        public void Add(string key, SensorReading value)
        {
            // Unlike the named property setters, this adds no null check on value, so null
            // readings can be stored.
            m_readings.Add(key, value);
        }

        /// <summary>
        /// Determines whether the specified name is contained in this record.
        /// </summary>
        /// <param name="key">
        /// The name.
        /// </param>
        /// <returns>
        /// <see langword="true"/> if the record contains the name; otherwise <see langword="false"/>.
        /// </returns>
        public bool ContainsKey(string key)
        {
            // Throws ArgumentNullException for a null key, from Dictionary.
            return m_readings.ContainsKey(key);
        }

        /// <summary>
        /// Gets an <see cref="ICollection{T}"/> containing the names in this record.
        /// </summary>
        public ICollection<string> Keys
        {
            get { return m_readings.Keys; }
        }

        /// <summary>
        /// Removes the sensor reading associated with the specified name.
        /// </summary>
        /// <param name="key">
        /// The name.
        /// </param>
        /// <returns>
        /// <see langword="true"/> if successful; otherwise <see langword="false"/>.
        /// </returns>
        public bool Remove(string key)
        {
            return m_readings.Remove(key);
        }

        /// <summary>
        /// Gets the sensor reading associated with the specified name.
        /// </summary>
        /// <param name="key">
        /// The name.
        /// </param>
        /// <param name="value">
        /// When this method returns, the reading associated with the specified name, if the key is found;
        /// otherwise, the default value for the type of the <paramref name="value"/> parameter. This parameter is
        /// passed uninitialized.
        /// </param>
        /// <returns><see langword="true"/> if the key was found; otherwise <see langword="false"/>.</returns>
        public bool TryGetValue(string key, out SensorReading value)
        {
            // On a miss, value is set to null.
            return m_readings.TryGetValue(key, out value);
        }

        /// <summary>
        /// Gets an <see cref="ICollection{T}"/> containing the readings.
        /// </summary>
        public ICollection<SensorReading> Values
        {
            get { return m_readings.Values; }
        }

        /// <summary>
        /// Gets or sets the reading associated with the specified name.
        /// </summary>
        /// <param name="key">
        /// The name of the value to get or set.
        /// </param>
        /// <returns>The reading for the specified name. Not guaranteed to be null.</returns>
        public SensorReading this[string key]
        {
            get
            {
                // Throws KeyNotFoundException for an absent name, whereas the named properties
                // throw NotSupportedException.
                return m_readings[key];
            }
            set
            {
                // Stores the value as given, with no null check.
                m_readings[key] = value;
            }
        }

        #endregion

        #region ICollection<KeyValuePair<string,SensorReadingValue>> Members

        /// <summary>
        /// Adds a reading associated with the specified name to thisrecord.
        /// </summary>
        /// <param name="item">
        /// The key/value to add to the record.
        /// </param>
        public void Add(KeyValuePair<string, SensorReading> item)
        {
            ((ICollection<KeyValuePair<string, SensorReading>>)m_readings).Add(item);
        }

        /// <summary>
        /// Removes all readings and their associated names from thisrecord.
        /// </summary>
        public void Clear()
        {
            ((ICollection<KeyValuePair<string, SensorReading>>)m_readings).Clear();
        }

        /// <summary>
        /// Determines whether thisrecord contains a specific sensor reading.
        /// </summary>
        /// <param name="item">
        /// The key/value pair to locate.
        /// </param>
        /// <returns>
        /// <see langword="true"/> if <paramref name="item"/> is found;
        /// <see langword="false"/> otherwise.
        /// </returns>
        public bool Contains(KeyValuePair<string, SensorReading> item)
        {
            // A pair matches only when its key exists and its reading is equal by SensorReading
            // equality.
            return ((ICollection<KeyValuePair<string, SensorReading>>)m_readings).Contains(item);
        }

        /// <summary>
        /// Copies the readings in this record to an array, starting at a particular array index.
        /// </summary>
        /// <param name="array">
        /// The one-dimensional array that is the destination of the elements copied from this record. The array must
        /// have zero-based indexing.
        /// </param>
        /// <param name="arrayIndex">
        /// The zero-based index in array at which copying begins.
        /// </param>
        public void CopyTo(KeyValuePair<string, SensorReading>[] array, int arrayIndex)
        {
            ((ICollection<KeyValuePair<string, SensorReading>>)m_readings).CopyTo(array, arrayIndex);
        }

        /// <summary>
        /// Gets the number of readings contained in thisrecord.
        /// </summary>
        public int Count
        {
            // Goes through the interface cast; this is the same count as m_readings.Count.
            get { return ((ICollection<KeyValuePair<string, SensorReading>>)m_readings).Count; }
        }

        /// <summary>
        /// Determines whether this record is read-only.
        /// </summary>
        /// <value>
        /// <see langword="true"/> if this record is read-only; otherwise, <see langword="false"/>.
        /// </value>
        public bool IsReadOnly
        {
            // A Dictionary reports false here, so the record is always writable.
            get { return ((ICollection<KeyValuePair<string, SensorReading>>)m_readings).IsReadOnly; }
        }

        /// <summary>
        /// Removes the first occurrence of a specific value from this record.
        /// </summary>
        /// <param name="item">
        /// The reading to remove from this record.
        /// </param>
        /// <returns>
        /// <see langword="true"/> if <paramref name="item"/> was successfully removed from this record; otherwise,
        /// <see langword="false"/>. 
        /// This method also returns <see langword="false"/> if <paramref name="item"/> is not found in the original 
        /// record.
        /// </returns>
        public bool Remove(KeyValuePair<string, SensorReading> item)
        {
            // Removes the entry only when both the name and the reading match.
            return ((ICollection<KeyValuePair<string, SensorReading>>)m_readings).Remove(item);
        }

        #endregion

        #region IEnumerable<KeyValuePair<string,SensorReadingValue>> Members

        /// <summary>
        /// Returns an enumerator that iterates through the collection.
        /// </summary>
        /// <returns>
        /// An enumerable list of name/reading pairings.
        /// </returns>
        public IEnumerator<KeyValuePair<string, SensorReading>> GetEnumerator()
        {
            // The enumerator throws if the record is modified during enumeration.
            return m_readings.GetEnumerator();
        }

        #endregion

        #region IEnumerable Members

        /// <summary>
        /// C# cannot automatically implement an explicit interface (<see cref="System.Collections.IEnumerable"/>).
        /// </summary>
        /// <returns>
        /// <see cref="GetEnumerator"/>.
        /// </returns>
        System.Collections.IEnumerator System.Collections.IEnumerable.GetEnumerator()
        {
            // Forwards to the generic enumerator so both enumeration paths yield the same pairs.
            return GetEnumerator();
        }

        #endregion
    }
}
