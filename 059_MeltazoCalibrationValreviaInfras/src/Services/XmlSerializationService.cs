namespace Meltazo.Calibration.Valrevia.Infrastructure.Services
{
    using System;
    using System.IO;
    using System.Xml.Serialization;
    using Meltazo.Calibration.Valrevia.Infrastructure.Entities;

    /// <summary>
    /// Reads and writes the global settings (GlobalSettings.xml) and the analysis order
    /// (SortSettings.xml), either beside the program or in the per-user folder
    /// &lt;LocalApplicationData&gt;\Explore, whose files the bootstrapper's first-launch reset deletes.
    /// </summary>
    public class XmlSerializationService : IXmlSerializationService, IXmlSortAnalysisSerializationService
    {
        /// <summary>
        /// Gets the full name of a settings file: beside the program when a local file is used,
        /// else in &lt;LocalApplicationData&gt;\Explore.
        /// </summary>
        public static string GetSettingsFile(bool isUsingLocalFile, string fileName)
        {
            string folder = isUsingLocalFile
                ? AppDomain.CurrentDomain.BaseDirectory
                : Path.Combine(System.Environment.GetFolderPath(System.Environment.SpecialFolder.LocalApplicationData), "Explore");
            return Path.Combine(folder, fileName);
        }

        public SettingsModel Load(bool isUsingLocalFile)
        {
            return Read<SettingsModel>(GetSettingsFile(isUsingLocalFile, SettingsManager.GlobalSettingsPath));
        }

        public void Save(bool isUsingLocalFile, SettingsModel settingsModel)
        {
            Write(GetSettingsFile(isUsingLocalFile, SettingsManager.GlobalSettingsPath), settingsModel);
        }

        SortAnalysisModel IXmlSortAnalysisSerializationService.Load(bool isUsingLocalFile)
        {
            return Read<SortAnalysisModel>(GetSettingsFile(isUsingLocalFile, SortAnalysisManager.GlobalSettingsPath));
        }

        public void Save(bool isUsingLocalFile, SortAnalysisModel sortAnalysisModel)
        {
            Write(GetSettingsFile(isUsingLocalFile, SortAnalysisManager.GlobalSettingsPath), sortAnalysisModel);
        }

        private static T Read<T>(string path) where T : new()
        {
            if (!File.Exists(path))
            {
                // A missing file is written with the defaults (its folder made), as 032's sort
                // settings service does, so the folder is there for the other settings files.
                T defaults = new T();
                Write(path, defaults);
                return defaults;
            }

            using (var stream = File.OpenRead(path))
            {
                return (T)new XmlSerializer(typeof(T)).Deserialize(stream);
            }
        }

        private static void Write<T>(string path, T value)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(path));
            using (var stream = File.Create(path))
            {
                new XmlSerializer(typeof(T)).Serialize(stream, value);
            }
        }
    }
}
