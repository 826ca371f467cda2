namespace Meltazo.Calibration.Jalvifen.Constants
{
    /// <summary>
    /// Static axis names
    /// </summary>
    public static class AxisNames
    {
        /// <summary>
        /// Gets the x axis name.
        /// </summary>
        public const string X = "X";

        /// <summary>
        /// Gets the y axis name.
        /// </summary>
        public const string Y = "Y";

        /// <summary>
        /// Gets the z axis name.
        /// </summary>
        public const string Z = "Z";

    }
}
