namespace Meltazo.Calibration.Valrevia.Model.Test
{
    /// <summary>
    /// Offset Calculation Type
    /// </summary>
    public enum ZeroPointOffsetTypes
    {
        /// <summary>
        /// SingleRun
        /// </summary>
        SingleRun,

        /// <summary>
        /// Average Runs
        /// </summary>
        AverageRuns
    }
}
