namespace Meltazo.Calibration.Valrevia.Infrastructure.Entities
{
    using System.Diagnostics.CodeAnalysis;
    using System.IO;
    using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
    using Meltazo.Calibration.Valrevia.Infrastructure.Services;

    /// <summary>
    /// The manager for the settings model and current user selection.
    /// </summary>
    [SuppressMessage("StyleCop.CSharp.MaintainabilityRules", "SA1401:FieldsMustBePrivate", Justification = "Reviewed.")]
    public class SettingsManager
    {
        /// <summary>
        /// An alterable global settings path containing all settings.
        /// </summary>
        public static string GlobalSettingsPath = "GlobalSettings.xml";

        /// <summary>
        /// Flag for Local file host usage.
        /// </summary>
        public static bool IsUsingLocalFile = false;

        /// <summary>
        /// The lock object.
        /// </summary>
        private static readonly object LoadingLock = new object();

        /// <summary>
        /// The currently held settings model.
        /// </summary>
        private static SettingsModel m_settings;

        /// <summary>
        /// Serialization service object
        /// </summary>
        private static IXmlSerializationService m_serializationService = null;

        /// <summary>
        /// Initializes a new instance of the <see cref="SettingsManager"/> class.
        /// </summary>
        /// <param name="serializationService">The serialization service to use to read/write to the settings file.</param>
        public SettingsManager(IXmlSerializationService serializationService)
        {
            m_serializationService = serializationService;

            LoadSettings();
        }

        /// <summary>
        /// Gets or sets the <see cref="SettingsModel"/> instance for the current user session.
        /// </summary>
        public static SettingsModel Instance
        {
            get
            {
                // Instance is being deserialized from file, wait until then before using it.
                if (m_settings == null)
                {
                    lock (LoadingLock)
                    {
                        if (m_settings == null)
                        {
                            m_settings = new SettingsModel();
                            LoadSettings();
                        }
                    }
                }

                return m_settings;
            }

            set
            {
                lock (LoadingLock)
                {
                    m_settings = value;

                    if (m_settings != null)
                    {
                        SaveSettings();
                    }
                }
            }
        }

        /// <summary>
        /// Records the Last used Error Compensation file location to settings Model and App Config.
        /// </summary>
        /// <param name="filePath">The last used file location.</param>
        public static void UpdateLastUsedErrorCompSettingsLocation(string filePath)
        {
            var fileInfo = new FileInfo(filePath);

            if (fileInfo.Exists)
            {
                // Update the last used location in the settings
                if (m_settings.LastOpenedErrorCompLocation == null ||
                    !m_settings.LastOpenedErrorCompLocation.Equals(fileInfo.Directory.FullName))
                {
                    m_settings.LastOpenedErrorCompLocation = fileInfo.Directory.FullName;
                    SaveSettings();
                }
            }
        }

        /// <summary>
        /// Records the Last used file location to settings Model and App Config.
        /// </summary>
        /// <param name="filePath">The last used file location.</param>
        public static void UpdateLastUsedFileLocation(string filePath)
        {
            var fileInfo = new FileInfo(filePath);

            if (fileInfo.Exists)
            {
                // Update the last used location in the settings
                if (m_settings.LastOpenedFilesLocation == null ||
                    !m_settings.LastOpenedFilesLocation.Equals(fileInfo.Directory.FullName))
                {
                    m_settings.LastOpenedFilesLocation = fileInfo.Directory.FullName;
                    SaveSettings();
                }
            }
        }

        /// <summary>
        /// Deserializes the XML settings file to the settings object.
        /// </summary>
        private static void LoadSettings()
        {
            if (m_serializationService != null)
            {
                m_settings = m_serializationService.Load(IsUsingLocalFile);
            }
        }

        /// <summary>
        /// Serializes the settings object to the XML settings file.
        /// </summary>
        private static void SaveSettings()
        {
            m_serializationService.Save(IsUsingLocalFile, m_settings);
        }
    }
}
