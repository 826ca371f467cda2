using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Xml.Serialization;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Services
{
    /// <summary>
    /// Holds the test repository (database) configurations and the current one, kept in
    /// DatabaseConfiguration_Beta.xml (the name the bootstrapper's first-launch reset deletes) in
    /// the settings folder.
    /// </summary>
    public class DatabaseConfigurationService : IDatabaseConfigurationService, ISupportSaveLoad
    {
        /// <summary>The file name of the stored configurations.</summary>
        public static string ConfigurationPath = "DatabaseConfiguration_Beta.xml";

        private bool m_isUsingLocalFile;

        public DatabaseConfigurationService()
        {
            AvailableConfigs = new List<TestRepositoryConfig>();
        }

        public event EventHandler CurrentChanged;

        public List<TestRepositoryConfig> AvailableConfigs { get; set; }

        public TestRepositoryConfig Current { get; set; }

        public void AddConfig(TestRepositoryConfig newConfig)
        {
            AvailableConfigs.Add(newConfig);
        }

        public void Remove(Guid id)
        {
            AvailableConfigs.RemoveAll(c => c.Id == id);
        }

        public void Update(Guid id, TestRepositoryConfig newConfig)
        {
            int index = AvailableConfigs.FindIndex(c => c.Id == id);
            if (index >= 0)
            {
                AvailableConfigs[index] = newConfig;
            }
        }

        public void RemoveAll()
        {
            AvailableConfigs.Clear();
        }

        public void Load(bool isUsingLocalFile)
        {
            m_isUsingLocalFile = isUsingLocalFile;
            DatabaseConfigurationService stored = Load();
            AvailableConfigs = stored.AvailableConfigs ?? new List<TestRepositoryConfig>();
            if (AvailableConfigs.Count == 0)
            {
                // First start: the local configuration (the Id the settings view and -openfromdb know
                // it by) on the file repository, so that a file given on the command line opens.
                AvailableConfigs.Add(new TestRepositoryConfig { Id = new Guid("D2DF443F-2B05-4468-8E10-88D48A133253"), ShortName = "Local", NetworkAddress = string.Empty, DatabaseType = "Meltazo.Calibration.Valrevia.Persistence.FileTestRepository" });
            }

            Current = stored.Current ?? AvailableConfigs.First();
        }

        public DatabaseConfigurationService Load()
        {
            string path = XmlSerializationService.GetSettingsFile(m_isUsingLocalFile, ConfigurationPath);
            if (!File.Exists(path))
            {
                return new DatabaseConfigurationService();
            }

            using (var stream = File.OpenRead(path))
            {
                return (DatabaseConfigurationService)new XmlSerializer(typeof(DatabaseConfigurationService)).Deserialize(stream);
            }
        }

        public void Save()
        {
            string path = XmlSerializationService.GetSettingsFile(m_isUsingLocalFile, ConfigurationPath);
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            using (var stream = File.Create(path))
            {
                new XmlSerializer(typeof(DatabaseConfigurationService)).Serialize(stream, this);
            }
        }

        /// <summary>
        /// Saves the configurations; a changed repository is announced by <see cref="CurrentChanged"/>.
        /// </summary>
        public void Save(bool isDataBaseRepoChanged = false)
        {
            Save();
            if (isDataBaseRepoChanged && CurrentChanged != null)
            {
                CurrentChanged(this, EventArgs.Empty);
            }
        }
    }
}
