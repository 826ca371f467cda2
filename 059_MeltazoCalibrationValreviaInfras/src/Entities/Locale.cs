namespace Meltazo.Calibration.Valrevia.Infrastructure.Entities
{
    /// <summary>
    /// Locale class stores key, value pair for localization.
    /// </summary>
    public class Locale
    {
        /// <summary>
        /// Gets or sets the locale Name (Name of the language according to its Culture)
        /// </summary>
        /// <value>locale Name</value>
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the locale Key (the two letter Language code [ISO 639-1 Alpha-2] or
        /// the two letter Language code followed by a hyphen followed by the two letter country
        /// code that specifies the culture.)
        /// </summary>
        /// <value> locale Key</value>
        public string Key { get; set; }
    }
}
