namespace Meltazo.Calibration.Valrevia.Model.Constants
{
    /// <summary>
    /// The detrend calculation method.
    /// </summary>
    public enum DetrendMethod
    {
        /// <summary>
        /// First and last point linear method.
        /// </summary>
        EndPointFit,
        
        /// <summary>
        /// Least squares fit linear method.
        /// </summary>
        LeastSquaresFit,
    }
}
