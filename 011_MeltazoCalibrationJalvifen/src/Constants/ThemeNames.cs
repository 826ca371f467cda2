namespace Meltazo.Calibration.Jalvifen.Constants
{
    /// <summary>
    /// Static Theme name
    /// </summary>
    public static class ThemeNames
    {
        /// <summary>
        /// Gets the opal theme name.
        /// </summary>
        public const string Opal = "Opal";

        /// <summary>
        /// Gets the onyx theme name.
        /// </summary>
        public const string Onyx = "Onyx";
    }
}
