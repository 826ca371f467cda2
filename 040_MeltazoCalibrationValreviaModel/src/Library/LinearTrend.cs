namespace Meltazo.Calibration.Valrevia.Model.Library
{
    /// <summary>
    /// A straight line fit of the form y = Slope * x + Intercept.
    /// </summary>
    public class LinearTrend
    {
        /// <summary>
        /// the y-Intercept.
        /// </summary>
        public double Intercept { get; set; }
        /// <summary>
        /// Slope of y-values versus to x-values.
        /// </summary>
        public double Slope { get; set; }
    }
}
