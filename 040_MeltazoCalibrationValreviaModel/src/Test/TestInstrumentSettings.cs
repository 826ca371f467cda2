namespace Meltazo.Calibration.Valrevia.Model.Test
{
    using System;
    using System.Collections.Generic;
    using System.ComponentModel;
    using System.Globalization;

    using Meltazo.Calibration.Valrevia.Model.Interface;

    /// <summary>
    /// TestInstrumentSettings class.
    /// </summary>
    /// <seealso cref="System.ICloneable" />
    public class TestInstrumentSettings : ICloneable
    {
        #region Private Fields

        private string m_name;

        // settings keyed against their name e.g. Speed, Acceleration, Range etc.
        private Dictionary<string, object> m_settings;

        #endregion Private Fields

        /// <summary>
        /// Initializes a new instance of the <see cref="TestInstrumentSettings"/> class.
        /// </summary>
        /// <param name="name">The name.</param>
        public TestInstrumentSettings(string name)
        {
            // This constructor does no validation, so the name may be null or blank here, unlike
            // the two-argument overload.
            this.m_name = name;
            this.m_settings = new Dictionary<string, object>();
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TestInstrumentSettings"/> class.
        /// </summary>
        /// <param name="name">The name.</param>
        /// <param name="settings">The settings.</param>
        public TestInstrumentSettings(string name, IDictionary<string, object> settings)
        {
            if (string.IsNullOrWhiteSpace(name))
            {
                throw new ArgumentNullException("name");
            }

            if (settings == null)
            {
                throw new ArgumentNullException("settings");
            }

            this.m_name = name;
            // The dictionary is copied, so later changes to the caller's dictionary do not reach
            // these settings; the values themselves are still shared.
            this.m_settings = new Dictionary<string, object>(settings);
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="TestInstrumentSettings"/> class.
        /// </summary>
        /// <param name="value">The value.</param>
        /// <exception cref="System.ArgumentNullException">value</exception>
        public TestInstrumentSettings(TestInstrumentSettings value)
        {
            if (value == null)
            {
                throw new ArgumentNullException("value");
            }

            this.m_name = value.m_name;
            // The copy constructor copies the dictionary but shares the values, while Clone also
            // clones ICloneable values.
            this.m_settings = new Dictionary<string, object>(value.m_settings);
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is dirty.
        /// </summary>
        /// <value><c>true</c> if this instance is dirty; otherwise, <c>false</c>.</value>
        public bool IsDirty { get; set; }

        /// <summary>
        /// Gets the name.
        /// </summary>
        /// <value>The name.</value>
        public string Name
        {
            get
            {
                return this.m_name;
            }
        }

        /// <summary>
        /// Gets the settings.
        /// </summary>
        /// <value>The settings.</value>
        public IDictionary<string, object> Settings
        {
            get
            {
                return this.m_settings;
            }
        }

        /// <summary>
        /// Clones this instance.
        /// </summary>
        /// <returns>Instance clone.</returns>
        public object Clone()
        {
            // MemberwiseClone copies IsDirty and the name, and the dictionary is then replaced so
            // the two instances do not share one map.
            var clone = this.MemberwiseClone() as TestInstrumentSettings;
            var valueClone = new Dictionary<string, object>();

            if (this.m_settings != null)
            {
                foreach (var entry in this.m_settings)
                {
                    var valueToCopy = entry.Value;

                    // Values that do not implement ICloneable are copied by reference, so mutable
                    // values of that kind stay shared between the original and the clone.
                    if (entry.Value is ICloneable)
                    {
                        valueToCopy = (entry.Value as ICloneable).Clone();
                    }

                    valueClone.Add(entry.Key, valueToCopy);
                }

                clone.m_settings = valueClone;
            }

            return clone;
        }

        /// <summary>
        /// Gets the specified key.
        /// </summary>
        /// <typeparam name="T">Type.</typeparam>
        /// <param name="key">The key.</param>
        /// <returns>T.</returns>
        public T Get<T>(string key)
        {
            // A missing key throws, so callers cannot tell absence from a stored null without
            // checking Settings first.
            if (!this.m_settings.ContainsKey(key))
            {
                throw new KeyNotFoundException();
            }

            var data = this.m_settings[key];
            if (data is T)
            {
                return (T)data;
            }

            // Values stored under another type, such as strings read from XML, are parsed with the
            // invariant culture, so "1.5" is read the same in every locale.
            var convertedData = TypeDescriptor.GetConverter(typeof(T)).ConvertFrom(null, CultureInfo.InvariantCulture, data);
            // The converted value is written back, so the next Get of the same type matches
            // directly; this mutates the settings without setting IsDirty.
            this.m_settings[key] = (T)convertedData;

            return (T)this.m_settings[key];
        }
    }
}
