namespace Meltazo.Calibration.Valrevia.EvvaRel
{
    /// <summary>
    /// Feature keys for the general analysis; OverallAccuracy and BidirectionalRepeatability share
    /// values with the straightness keys.
    /// </summary>
    public static class EvvaRelFeatures
    {
        /// <summary>
        /// "Overall accuracy"
        /// </summary>
        public const string OverallAccuracy = "OverallAccuracy";
        /// <summary>
        /// "Forward repeatability"
        /// </summary>
        public const string ForwardRepeatability = "FwRep";
        /// <summary>
        /// "Reverse repeatibility"
        /// </summary>
        public const string ReverseRepeatability = "BwRep";
        /// <summary>
        /// "Bidirectional repeatability"
        /// </summary>
        public const string BidirectionalRepeatability = "BidirectionalRepeatability";
    }
}
