using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Xml;
using System.Xml.Serialization;

namespace Meltazo.Calibration.Valrevia.Installer.Bootstrapper.ViewModels
{
    /// <summary>
    /// This is a static-only helper, and its private constructor prevents any instance from being
    /// created.
    /// </summary>
    public sealed class InstallerCulture
    {
        private InstallerCulture()
        {

        }

        /// <summary>
        /// Sets the UI culture of the current thread to the best supported match.
        /// </summary>
        public static void SetInstallerCulture()
        {
            IList<CultureInfo> supportedCultures = null;
            CultureInfo currentLanguage = null;

            // Any failure below, including a missing or malformed settings file that leaves the
            // settings null, falls through to the English fallback in the catch block.
            try
            {
                supportedCultures = GetSupportedCultures();
                var culture = Thread.CurrentThread.CurrentCulture;

                // Matching goes from the most exact to the loosest: the full name (e.g. en-GB),
                // then the parent (en), then the two-letter language code.
                currentLanguage = (from listed in supportedCultures
                                   where (listed.Name == culture.Name)
                                   select listed).FirstOrDefault();

                // As there are variants in the culture dats
                // i.e. en and en-GB are different
                // the is try to match of parent family en
                if (currentLanguage == null)
                {
                    currentLanguage = (from listed in supportedCultures
                                       where (listed.Name == Thread.CurrentThread.CurrentCulture.Parent.Name)
                                       select listed).FirstOrDefault();
                }
                // If ther is no family match look only at the language
                // i.e. en-GB is en-US with language en
                if (currentLanguage == null)
                {
                    currentLanguage = (from listed in supportedCultures
                                       where (listed.TwoLetterISOLanguageName == culture.TwoLetterISOLanguageName)
                                       select listed).FirstOrDefault();
                }

                // Failing all other matches just choose English.
                if (currentLanguage == null)
                {
                    // English is used when nothing matches, including when the settings file is
                    // absent and the list is empty.
                    currentLanguage = new CultureInfo("en");
                }

                // Update the current UI thread's culture
                Thread.CurrentThread.CurrentUICulture = currentLanguage;
            }
            catch (Exception)
            {
                // Any exception whatsover
                // results in the installer working in English
                Thread.CurrentThread.CurrentUICulture = new CultureInfo("en");
            }
        }

        /// <summary>
        /// Reads the supported cultures from the settings file.
        /// </summary>
        /// <returns></returns>
        static IList<CultureInfo> GetSupportedCultures()
        {
            //
            // Internal members
            string strAppSettingsXmlFile = string.Empty;
            // The lookup reads the XML file that sits next to this assembly.
            string strLanguages = string.Empty;
            string strAppSettingsXmlPath = string.Empty;
            ApplicationSettings settings = null;
            List<CultureInfo> supportedCultures = new List<CultureInfo>();

            //
            // The settings filename
            strAppSettingsXmlFile = "SupportedCultures.xml";

            //
            // The settings wil always be in the executing assembly directory
            strAppSettingsXmlPath = Path.Combine(Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location),
                                                                       strAppSettingsXmlFile);

            // A missing file yields an empty list rather than an error.
            if (new FileInfo(strAppSettingsXmlPath).Exists)
            {
                //
                // Serialize the app data into our object
                XmlSerializer serializer = new XmlSerializer(typeof(ApplicationSettings));
                using (var xmlReader = XmlReader.Create(strAppSettingsXmlPath))
                {
                    // If the XML root does not match ApplicationSettings, the settings stay null,
                    // and the split below then throws into the caller's catch.
                    if (serializer.CanDeserialize(xmlReader))
                    {
                        settings = (ApplicationSettings)serializer.Deserialize(xmlReader);
                    }
                }

                // Build up a list of the languages supported
                var languages = settings.SupportedLanguages.Split(',');
                foreach (var language in languages)
                {
                    var languageParts = language.Split(':');
                    // An unknown culture name throws here, which also sends the caller to the
                    // English fallback.
                    supportedCultures.Add(new CultureInfo(languageParts[0].Trim()));
                }
            }

            return supportedCultures;
        }
    }
}
