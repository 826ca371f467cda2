namespace Meltazo.Calibration.Valrevia.Installer.Bootstrapper.ViewModels
{
    /// <summary>
    /// This class is used to serialize XML containing any applications settings
    /// </summary>
    public class ApplicationSettings
    {
        /// <summary>
        /// Holds comma-separated entries, and only the part before any colon is read as a culture
        /// name, e.g. "de:German, fr" gives de and fr.
        /// </summary>
        public string SupportedLanguages { get; set; }
    }
}
