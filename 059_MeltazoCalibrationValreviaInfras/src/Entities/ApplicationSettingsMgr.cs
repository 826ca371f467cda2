namespace Meltazo.Calibration.Valrevia.Infrastructure.Entities
{
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.IO;
    using System.Reflection;
    using System.Xml;
    using System.Xml.Serialization;

    /// <summary>
    /// Lazily loads the application settings from an XML file.
    /// </summary>
    public class ApplicationSettingsMgr
    {
        /// <summary>
        /// Prevents a default instance of the <see cref="ApplicationSettingsMgr"/> class from being created.
        /// </summary>
        private ApplicationSettingsMgr()
        {
            this.LoadSettingsFromXML();
        }

        /// <summary>
        /// Gets the singleton instance of the <see cref="ApplicationSettingsMgr"/>.
        /// </summary>
        public static ApplicationSettingsMgr Instance
        {
            get
            {
                return SingleInstance.Value;
            }
        }

        /// <summary>
        /// Gets the ApplicationSettings structure object that was deserialized.
        /// </summary>
        public ApplicationSettings Settings { get; private set; }

        /// <summary>
        /// Returns the Supported Cultures.
        /// </summary>
        /// <returns>The localization strings collection.</returns>
        public IList<CultureInfo> GetSupportedCultures()
        {
            IList<CultureInfo> cultures = new List<CultureInfo>();

            var languages = this.Settings.SupportedLanguages.Split(',');
            foreach (string val in languages)
            {
                var tmpLang = val.Split(':');
                cultures.Add(new CultureInfo(tmpLang[0].Trim()));
            }

            return cultures;
        }

        private static readonly Lazy<ApplicationSettingsMgr> SingleInstance
            = new Lazy<ApplicationSettingsMgr>(() => new ApplicationSettingsMgr(), System.Threading.LazyThreadSafetyMode.ExecutionAndPublication);

        // Application settings xml path
        private static string m_settingsPath = "ApplicationSettings.xml";

        /// <summary>
        /// Loads the application settings from XML.
        /// </summary>
        private void LoadSettingsFromXML()
        {
            // Load application settings
            var currentAssemblyDirectoryFile = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location) + "\\" + m_settingsPath;
            var settingsFile = new FileInfo(currentAssemblyDirectoryFile);

            // Does the settings file exist?
            if (settingsFile.Exists)
            {
                var serializer = new XmlSerializer(typeof(ApplicationSettings));
                var xmlReader = XmlReader.Create(currentAssemblyDirectoryFile);

                if (serializer.CanDeserialize(xmlReader))
                {
                    this.Settings = (ApplicationSettings)serializer.Deserialize(xmlReader);
                }

                xmlReader.Close();

                return;
            }
            else
            {
                // Create new application settings
                this.Settings = new ApplicationSettings();
                this.Settings.LicenceServer = "https://licensing-test.example/flexnet/services/ActivationService";
                this.Settings.ManualActivationURL = "http://www.vendor-site.example/licensing/xcalview";
                this.Settings.SupportedLanguages = "en:English, ja:Japanese";

                // Save these settings to an XML file
                var serializer = new XmlSerializer(typeof(ApplicationSettings));

                // Write the serialized XML into a file
                var xmlWriter = XmlWriter.Create(currentAssemblyDirectoryFile);
                serializer.Serialize(xmlWriter, this.Settings);
                xmlWriter.Close();
            }
        }
    }
}
