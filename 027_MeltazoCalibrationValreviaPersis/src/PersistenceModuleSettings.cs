/*
 * Provides a single, lazily created PersistenceSettings shared through Instance. The first access
 * reads the XML file named by the SettingsFile application setting, or, when that file is absent,
 * creates it with the defaults so later runs load the same values.
 */
using System;
using System.IO;
using System.Xml.Serialization;
using Meltazo.Calibration.Valrevia.Persistence.Properties;

namespace Meltazo.Calibration.Valrevia.Persistence
{
    public class PersistenceModuleSettings
    {
		#region Singleton pattern

		// Static/Singleton reference to individual Instance
		private static PersistenceModuleSettings m_instance;

		private PersistenceModuleSettings()
		{
			// A relative SettingsFile path is resolved against the process current directory at
			// the moment of first access.
			if((new FileInfo(Properties.Settings.Default.SettingsFile).Exists))
			{
				XmlSerializer xs = new XmlSerializer(typeof(PersistenceSettings));
				TextReader sr = new StreamReader(Properties.Settings.Default.SettingsFile);
				m_settings = (PersistenceSettings)xs.Deserialize(sr);
				sr.Close();
			}
			else
			{
				m_settings = new PersistenceSettings();
				XmlSerializer xs = new XmlSerializer(typeof(PersistenceSettings));
				TextWriter ws = new StreamWriter(Properties.Settings.Default.SettingsFile);
				xs.Serialize(ws, m_settings);
				ws.Close();
			}
		}

		#endregion

		// Property which returns Instance, having Lazy Instantiation
		public static PersistenceModuleSettings Instance
		{
			get
			{
				if (m_instance == null)
				{
					// Get Settings from saved file and populate Instance
					m_instance = new PersistenceModuleSettings();
				}
				return m_instance;
			}
		}

		private PersistenceSettings m_settings;
		public PersistenceSettings Settings
		{
			get { return m_settings; }
		}
    }
}
