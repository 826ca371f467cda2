namespace Meltazo.Calibration.Valrevia.Model.Constants
{
    /// <summary>
    /// The trend calc type.
    /// </summary>
    public enum TrendAvgCalcType
    {
        /// <summary>
        /// Runs are averaged.
        /// </summary>
        RunByRun,

        /// <summary>
        /// Runs are looked at and then averaged.
        /// </summary>
        AveragingRuns,

        /// <summary>
        /// All runs are averaged together.
        /// </summary>
        AveragingAll,
    }
}
