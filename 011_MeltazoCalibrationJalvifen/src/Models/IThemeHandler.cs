namespace Meltazo.Calibration.Jalvifen.Models
{
    /// <summary>
    /// Applies an application theme chosen by name, such as the values in ThemeNames.
    /// </summary>
    public interface IThemeHandler
    {
        /// <summary>
        /// Sets the specified application theme.
        /// </summary>
        /// <param name="theme">The theme.</param>
        void SetTheme(string theme);

        /// <summary>
        /// Sets the specified application theme.
        /// </summary>
        /// <param name="theme">The theme.</param>
        void SetTheme(string theme, bool force);
    }
}
