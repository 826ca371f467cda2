namespace Meltazo.Calibration.Valrevia.Infrastructure.Entities
{
    /// <summary>
    /// The application settings read by <see cref="ApplicationSettingsMgr"/> from ApplicationSettings.xml.
    /// </summary>
    public class ApplicationSettings
    {
        public string SupportedLanguages { get; set; }

        public string LicenceServer { get; set; }

        public string ManualActivationURL { get; set; }

        public FileVersionInfoData SoftwareUpdateDetails { get; set; }
    }
}
