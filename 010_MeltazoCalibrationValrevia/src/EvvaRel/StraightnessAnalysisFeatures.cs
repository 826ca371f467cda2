namespace Meltazo.Calibration.Valrevia.EvvaRel
{
    /// <summary>
    /// Keys of the result dictionary; the string values are the lookup keys, so renaming a value
    /// breaks consumers that look results up by it.
    /// </summary>
    public class StraightnessAnalysisFeatures
    {
        #region Meltazo Straightness Analysis Features

        /// <summary>
        /// OverallAccuracy
        /// </summary>
        public const string OverallAccuracy = "OverallAccuracy";

        /// <summary>
        /// Unidirectional repeatability
        /// </summary>
        public const string UnidirectionalReapeatablity = "UnidirectionalRepeatability";

        /// <summary>
        /// Bidirectioonal repeatability
        /// </summary>
        public const string BidirectionalRepeatability = "BidirectionalRepeatability";

        /// <summary>
        /// Straightness error (peak - valley)
        /// </summary>
        public const string StraightnessError = "StraightnessError";

        /// <summary>
        /// Mean reversal
        /// </summary>
        public const string MeanReversal = "MeanRev";

        #endregion
    }
    /// <summary>
    /// Keys of the plot series dictionary; the values contain spaces and are used as-is.
    /// </summary>
    public class StraightnessAnalysisSeries
    {
        #region Meltazo Straightness Analysis Series

        /// <summary>
        /// Forward mean deviation series
        /// </summary>
        public const string MeanForwardSeries = "Mean Forward";

        /// <summary>
        /// Reverse mean deviation
        /// </summary>
        public const string MeanReverseSeries = "Mean Reverse";

        /// <summary>
        /// Forward 3std
        /// </summary>
        public const string StdForwardSeries = "Std Forward";

        /// <summary>
        /// Reverse 3std
        /// </summary>
        public const string StdReverseSeries = "Std Reverse";

        /// <summary>
        /// Accuracy max
        /// </summary>
        public const string AccuracyMaxSeries = "Max Accuracy";

        /// <summary>
        /// Accuracy min
        /// </summary>
        public const string AccuracyMinSeries = "Min Accuracy";
        #endregion	
    }
}
