namespace Meltazo.Calibration.Analysis.Iso10360
{
    /// <summary>
    /// Contains names of all the features that are used in the Analysis view model
    /// </summary>
    public class FeatureNames
    {
        /// <summary>
        /// Feature name for Max permissible error
        /// </summary>
        public const string MaxPermissibleError = "MaxPermissibleError";

        /// <summary>
        /// Feature name for Max repeatability range
        /// </summary>
        public const string MaxRepeatabilityRange = "MaxRepeatabilityRange";

        /// <summary>
        /// Feature name for repeatability range error
        /// </summary>
        public const string RepeatabilityRangeError = "RepeatabilityRangeError";

        /// <summary>
        /// The dummy private constructor
        /// </summary>
        private FeatureNames()
        {
        }
    }
}
