namespace Meltazo.Calibration.Valrevia.Analysis.Vdi2617.Analysis
{
    /// <summary>
    /// List all RUMDAS analysis features that are related to this service
    /// This can be used for making querries even if you dont an instance of Calibration Service
    ///   
    /// </summary>
    public sealed class FeatureNames
    {
        public const string BestOutPercentage = "BestOutPercentage";
        /// <summary>
        /// The stored key is "UMaxBand", not the constant's name; queries and saved series use that
        /// value.
        /// </summary>
        public const string HeightMarker = "UMaxBand";
        public const string MeanOutPercentage = "MeanOutPercentage";
        public const string OutAtRefPosition = "OutAtRefPosition";
        public const string ParallelLine1 = "LowParallelLine";
        public const string ParallelLine2 = "HighParallelLine";
        public const string UMax = "UMax";
        /// <summary>
        /// This value starts with a lower-case letter, unlike the others, and lookups must match it
        /// exactly.
        /// </summary>
        public const string WorstMeanOutPosition = "worstMeanOutPosition";
        public const string WorstOutPercentage = "WorstOutPercentage";

        /// <summary>
        /// Avoid instances of
        /// </summary>
        private FeatureNames()
        {
        }
    }
}
