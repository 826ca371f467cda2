namespace Meltazo.Calibration.Jalvifen.Services
{
    /// <summary>
    /// Provides a mechanism to indicate the choice of axis.
    /// </summary>
    public enum AxisSelectionResult
    {
        /// <summary>
        /// A result of Cancel indicates that operation has been cancelled.
        /// </summary>
        Cancel = 0,

        /// <summary>
        /// A result of X, Y or Z indicates that choice of axis.
        /// </summary>
        X,

        /// <summary>
        /// A result of X, Y or Z indicates that choice of axis.
        /// </summary>
        Y,

        /// <summary>
        /// A result of X, Y or Z indicates that choice of axis.
        /// </summary>
        Z
    }
}
