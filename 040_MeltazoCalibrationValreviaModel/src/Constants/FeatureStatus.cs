namespace Meltazo.Calibration.Valrevia.Model.Constants
{
    /// <summary>
    /// The status of a feature.
    /// </summary>
    public enum FeatureStatus
    {
        /// <summary>
        /// The status has not been tested.
        /// </summary>
        NotSet,

        /// <summary>
        /// The status is ok.
        /// </summary>
        Ok,

        /// <summary>
        /// The status has at least one warning.
        /// </summary>
        Warning,

        /// <summary>
        /// The status has at least one error.
        /// </summary>
        Error,
    }
}
