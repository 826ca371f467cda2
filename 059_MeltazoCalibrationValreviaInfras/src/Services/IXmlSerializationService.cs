using System.Windows;
using System.Web;
using System.Xml.Serialization;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Services
{
    /// <summary>
    /// Controls the Loading and Saving of settings data.
    /// </summary>
    public interface IXmlSerializationService
    {
        /// <summary>
        /// Loads saved settings data.
        /// </summary>
        /// <returns>A settings model object.</returns>
        SettingsModel Load(bool isUsingLocalFile);

        /// <summary>
        /// Saves settings data. 
        /// </summary>
        /// <param name="settingsModel">Settings object to be saved.</param>
        void Save(bool isUsingLocalFile, SettingsModel settingsModel);
    }
}
