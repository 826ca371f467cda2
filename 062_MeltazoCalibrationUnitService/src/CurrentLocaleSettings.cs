using System;
using System.Collections.Generic;
using System.Configuration;
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.UnitService
{
    [Serializable]
    public class ScaleSettings
    {
        public string Name { get; set; }
        public LocaleUnitSettings Locale { get; set; }
    }

    [Serializable]
    public class LocaleUnitSettings
    {
        public string Name
        {
            get;
            set;
        }
        public int DefaultPrecision
        {
            get;
            set;
        }
    }

    [Serializable]
    [XmlRoot("LocaleUnits", Namespace = "", IsNullable = false)]
    public class SerializableDictionary: System.Collections.Generic.Dictionary<string, LocaleUnitSettings>, IXmlSerializable // class must be public
    {
        // must implement method even though not using any schema!
        public System.Xml.Schema.XmlSchema GetSchema()
        {
            return null;
        }

        public void ReadXml(XmlReader reader)
        {
            XmlSerializer unitSerializer = new XmlSerializer(typeof(ScaleSettings));
                
            // IsEmptyElement must be read before Read() moves past the start tag. After that, the
            // self-closing form can no longer be told apart from an open element.
            bool wasEmpty = reader.IsEmptyElement; // must go before calling .Read()

            // move to first element in xml
            reader.Read();
            if (wasEmpty)
                return;

            // Each pass deserializes one ScaleSettings element and stops at the wrapper's end tag.
            // A duplicate scale name makes Add throw.
            while (reader.NodeType != System.Xml.XmlNodeType.EndElement)
            {
                // deserialize the Unit object
                ScaleSettings scale = (ScaleSettings)unitSerializer.Deserialize(reader);

                // add the deserialized object to the dictionary
                this.Add(scale.Name, scale.Locale);

                // move to next element after the whole Item element has been read
                reader.MoveToContent();
            }
        }

        /// <summary>
        /// Writes one ScaleSettings element per entry, so ReadXml can rebuild the same pairs.
        /// </summary>
        public void WriteXml(XmlWriter writer)
        {
            // serializer for the Item object we created
            XmlSerializer unitSerializer = new XmlSerializer(typeof(ScaleSettings));

            // iterate through all the keys in the dictionary
            foreach (string key in this.Keys)
            {
                // create and populate an item object to wrap our values
                ScaleSettings scale = new ScaleSettings { Name = key, Locale = this[key] };

                // serialize our item wrapper
                unitSerializer.Serialize(writer, scale);
            }
        }
    }

    /// <summary>
    /// Process-wide holder of the per-user unit and precision choice for each scale, keyed by scale
    /// name. All access to the dictionary is serialized on s_syncObject.
    /// </summary>
    public class CurrentLocaleSettings
    {
        private const string UnitsConfig = "units.config";
        
        private static object s_syncObject = new object();
        private static CurrentLocaleSettings s_instance;
        private SerializableDictionary m_locales;
        private bool m_isInitialized;
        private string m_configFilePath;

        /// <summary>
        /// Loads lazily on first use. If Load throws, m_isInitialized stays false, so the next call
        /// tries again.
        /// </summary>
        private void EnsureInitialized()
        {
            if (m_isInitialized)
            {
                return;
            }

            // This could throw, and if it does we'll try again next time
            // If CurrentLocaleSettings.Instance was used in a static constructor it would be possible to deadlock here
            lock (s_syncObject)
            {
                // Checked again inside the lock so that two threads racing past the first test
                // load only once.
                if (m_isInitialized)
                {
                    return;
                }

                this.Load();
                m_isInitialized = true;
            }
        }

        public static CurrentLocaleSettings Instance
        {
            get
            {
                if (s_instance == null)
                {
                    lock (s_syncObject)
                    {
                        if (s_instance == null)
                        {
                            s_instance = new CurrentLocaleSettings();
                        }
                    }
                }

                return s_instance;
            }
        }

        /// <summary>
        /// Resolves the display unit for a scale and writes it, with its precision, back onto the
        /// scale. When there is no stored entry, it uses the scale's locale unit, then the
        /// dimension's locale unit if the scale has it, then any unit. An entry chosen this way is
        /// remembered in memory but not saved.
        /// </summary>
        public IUnit GetLocaleSetting(Scale scale)
        {
            Guard.ArgumentNotNull(scale, "scale");

            this.EnsureInitialized();

            lock (s_syncObject)
            {
                string key = scale.Name;

                // check configuration has an entry for the dimension
                if (!m_locales.ContainsKey(key))
                {
                    // try the units default
                    IUnit defaultUnit = scale.LocaleUnit;
                    if (defaultUnit == null)
                    {
                        // try the scale default
                        defaultUnit = scale.ScaleDimension.LocaleUnit;
                        // The dimension's locale unit is only usable if this scale holds a unit
                        // with the same name.
                        if ((defaultUnit == null) || !scale.Units.ContainsKey(defaultUnit.Name))
                        {
                            // fall back to the first unit found
                            IEnumerator<IUnit> enumerator = scale.Units.Values.GetEnumerator();
                            if (!enumerator.MoveNext())
                            {
                                // A scale with no units has no display unit to fall back on.
                                throw new InvalidDataException();
                            }
                            defaultUnit = enumerator.Current;
                        }
                    }

                    // create a locale setting from the default
                    LocaleUnitSettings newLocale = new LocaleUnitSettings { Name = defaultUnit.Name, DefaultPrecision = defaultUnit.DefaultPrecision };
                    m_locales.Add(key, newLocale);
                }

                LocaleUnitSettings localeSettings = m_locales[key];

                // check it is a valid setting for this dimension
                if (!scale.Units.ContainsKey(localeSettings.Name))
                {
                    // A stored name that this scale no longer holds, for example from an older
                    // settings file, is rejected here rather than silently replaced.
                    throw new InvalidDataException();
                }

                // update the dimension locale setting
                scale.LocaleUnit = scale.Units[localeSettings.Name];

                // update the default precision
                scale.LocaleUnit.DefaultPrecision = localeSettings.DefaultPrecision;

                return scale.LocaleUnit;
            }
        }

        /// <summary>
        /// Updates memory only. Call Save to persist the change.
        /// </summary>
        public void SetLocaleSetting(IScale scale, IUnit value)
        {
            Guard.ArgumentNotNull(scale, "scale");
            Guard.ArgumentNotNull(value, "value");

            this.EnsureInitialized();
            
            lock (s_syncObject)
            {
                // validate value is for the correct dimension
                if (!scale.Units.ContainsKey(value.Name))
                {
                    throw new ArgumentException("value");
                }

                // update configuration locale
                string key = scale.Name;
                LocaleUnitSettings newValue = new LocaleUnitSettings { Name = value.Name, DefaultPrecision = value.DefaultPrecision };

                if (!m_locales.ContainsKey(key))
                {
                    m_locales.Add(key, newValue);
                }
                else
                {
                    m_locales[key] = newValue;
                }
            }
        }

        /// <summary>
        /// Deletes only the per-user file. The in-memory settings stay as they are until the
        /// process restarts.
        /// </summary>
        public void Reset()
        {
            string configPath = DeterminePath();
            if (File.Exists(configPath))
            {
                File.Delete(configPath);
            }
        }

        public void Save()
        {
            // Save before any get or set would write an empty dictionary over the user's file, so
            // it is refused.
            if (!m_isInitialized)
            {
                throw new InvalidOperationException();
            }

            lock (s_syncObject)
            {
                XmlWriterSettings settings = new XmlWriterSettings();
                settings.Indent = true;
                settings.ConformanceLevel = ConformanceLevel.Document;
                XmlWriter writer = XmlWriter.Create(m_configFilePath, settings);

                XmlSerializer serializer = new XmlSerializer(typeof(SerializableDictionary));
                serializer.Serialize(writer, m_locales);

                writer.Close();
            }
        }

        private void Load()
        {
            m_locales = new SerializableDictionary();
            m_configFilePath = DeterminePath();
            
            // With no per-user file yet, it falls back to units.config resolved against the
            // working directory. Saves always go to the per-user path.
            string configFileToRead = File.Exists(m_configFilePath) ? m_configFilePath : UnitsConfig;

            if (File.Exists(configFileToRead))
            {
                XmlReader reader = XmlReader.Create(configFileToRead);

                XmlSerializer serializer = new XmlSerializer(typeof(SerializableDictionary));
                m_locales = (SerializableDictionary)serializer.Deserialize(reader);

                reader.Close();
            }
        }

        private string DeterminePath()
        {
            // determine the user settings folder
            DirectoryInfo settingsFolder = new DirectoryInfo(Path.GetDirectoryName(ConfigurationManager.OpenExeConfiguration(ConfigurationUserLevel.PerUserRoamingAndLocal).FilePath));

            // if folder does not exist, create it for the user
            if (!settingsFolder.Exists)
            {
                settingsFolder.Create();
            }

            // read the configuration file from the user settings folder (which may create the local settings file)
            return Path.Combine(settingsFolder.FullName, UnitsConfig);
        }
    }
}
