using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using System.Globalization;
using System.Reflection;
using System.Resources;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Services
{
    /// <summary>
    /// Looks up localised strings from the library's embedded resources in the current UI culture,
    /// a caller-chosen culture or the culture named by the SoftwareLocale setting. The manager is
    /// static and every constructor call replaces it; Instance creates one shared object on first
    /// use.
    /// </summary>
    public class LocalisedResourceService : IStringService
    {
        #region Private Fields
        private static ResourceManager m_resourceMgr;
        private static LocalisedResourceService m_instance;
        #endregion

        #region Constructors
        public LocalisedResourceService()
        {
            m_resourceMgr = new ResourceManager("Meltazo.Calibration.Valrevia.Infrastructure.Library.Properties.Infrastructure.LibraryResources", Assembly.GetExecutingAssembly());
        }

        internal static LocalisedResourceService Instance
        {
            get
            {
                if (m_instance == null)
                {
                    m_instance = new LocalisedResourceService();
                }
                return m_instance;
            }
        }
        #endregion

        #region Instance Methods

        public string GetString(string key)
        {
            // key.Trim() throws on a null key; surrounding spaces in keys are ignored in every
            // lookup method here.
            return m_resourceMgr.GetString(key.Trim(), CultureInfo.CurrentUICulture);
        }

        public string GetSettingsCultureString(string key)
        {
            string culture = string.Empty;
            culture = SettingsManager.Instance.SoftwareLocale;
            // Builds a new CultureInfo on each call, so an invalid or null SoftwareLocale throws
            // here rather than falling back.
            return m_resourceMgr.GetString(key.Trim(), new CultureInfo(culture));
        }

        public string GetStringForCulture(string key, CultureInfo culture)
        {
            return m_resourceMgr.GetString(key.Trim(), culture);
        }

        /// <summary>
        /// Falls back in three steps: e.g. "Save" first looks up "Save", then "LblSave", and if
        /// both are missing or empty returns "Save" unchanged. Null or empty input returns an empty
        /// string.
        /// </summary>
        public string TryGetLocalisedString(string strValue)
        {
            if (!string.IsNullOrEmpty(strValue))
            {
                string tmpValue = GetSettingsCultureString(strValue);
                if (!string.IsNullOrEmpty(tmpValue))
                {
                    return tmpValue;
                }

                tmpValue = GetSettingsCultureString("Lbl" + strValue);
                if (!string.IsNullOrEmpty(tmpValue))
                {
                    return tmpValue;
                }
                else
                {
                    return strValue;
                }
            }

            return string.Empty;
        }
        #endregion
    }
}
