namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.Print
{
    /// <summary>
    /// Print layout style.
    /// </summary>
    public enum PrintLayout
    {
        /// <summary>
        /// Landscape.
        /// </summary>
        Landscape = 0,

        /// <summary>
        /// Portrait.
        /// </summary>
        Portrait = 1
    }
}
