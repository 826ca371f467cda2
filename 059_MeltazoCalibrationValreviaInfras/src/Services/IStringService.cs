using System.Globalization;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Services
{
    /// <summary>
    /// Provides access to a localised string service that will give the caller
    /// a set of localised resources to suit the user interface culture as specified
    /// by the user's PCM settings.
    /// </summary>
    public interface IStringService
    {
        /// <summary>
        /// Gets a string in the culture chosen in the settings rather than the current UI culture.
        /// </summary>
        string GetSettingsCultureString(string key);
        
        /// <summary>
        /// Gets a string for a specific key using the current UI Culture for the
        /// returned string.
        /// </summary>
        /// <param name="key">Typically the MSG_XXX</param>
        /// <returns>string value</returns>
        string GetString(string key);

        /// <summary>
        /// Gets a string for an explicit culture.
        /// </summary>
        string GetStringForCulture(string key, CultureInfo culture);

        /// <summary>
        /// Looks up a localised form of the given value.
        /// </summary>
        string TryGetLocalisedString(string strValue);
    }
}
