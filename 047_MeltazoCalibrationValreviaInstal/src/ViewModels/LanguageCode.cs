using Meltazo.Calibration;

namespace Meltazo.Calibration.Valrevia.Installer.Bootstrapper.ViewModels
{
    public class LanguageCode
    {
        /// <summary>
        /// The numeric code is passed unchanged into LanguageSelectionEventArgs, e.g. 1033 for the
        /// English entry.
        /// </summary>
        public int Code { get; set; }

        /// <summary>
        /// XML hack
        /// </summary>
        public string CultureCode { get; set; }

        /// <summary>
        /// Gets the name.
        /// </summary>
        /// <value>The name.</value>
        public string Name { get; set; }
    }
}
