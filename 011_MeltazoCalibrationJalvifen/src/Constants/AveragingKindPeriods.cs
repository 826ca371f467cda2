namespace Meltazo.Calibration.Jalvifen.Constants
{
    /// <summary>
    /// Statics period by which to set averaging period for a given averaging kind (for XL-80 and XM).
    /// </summary>
    public static class AveragingKindPeriods
    {
        /// <summary>
        /// Statics period by which to set averaging period for the "Fast" averaging kind (for XL-80 and XM).
        /// </summary>
        public const double FastAveragingPeriodInSeconds = 0.4625;

        /// <summary>
        /// Statics period by which to set averaging period for the "Slow" averaging kind (for XL-80 and XM).
        /// </summary>
        public const double SlowAveragingPeriodInSeconds = 3.7007;

        /// <summary>
        /// Statics period by which to set averaging period when there's no averaging (for XL-80 and XM).
        /// </summary>
        public const double NoAveragingPeriod = 0d;
    }
}
