/*
 * Carries the chosen language's numeric code and culture name from LanguageSelectionVM's
 * SelectCommand to LanguageSelectionComplete subscribers.
 */
using System;

namespace Meltazo.Calibration.Valrevia.Installer.Bootstrapper.ViewModels
{
    /// <summary>
    /// Contains the language selection event arguments
    /// </summary>
    public class LanguageSelectionEventArgs : EventArgs
    {
        /// <summary>
        /// With the single hard-coded English entry, these values are 1033 and "en".
        /// </summary>
        public LanguageSelectionEventArgs(int code, string culture)
        {
            this.Code = code;
            this.CultureCode = culture;
        }

        public int Code { get; private set; }

        public string CultureCode { get; private set; }
    }
}
