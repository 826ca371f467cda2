namespace Meltazo.Calibration.Valrevia.Model.Library
{
    /// <summary>
    /// MeasurementMode
    /// </summary>
    public enum MeasurementModes
    {
        /// <summary>
        /// Linear
        /// </summary>
        Linear,
        /// <summary>
        /// Angular
        /// </summary>
        Angular,
        /// <summary>
        /// StraightnessShort
        /// </summary>
        StraightnessShort,
        /// <summary>
        /// StraightnessLong
        /// </summary>
        StraightnessLong,
        /// <summary>
        /// StraightnessAny
        /// </summary>
        StraightnessAny,
        /// <summary>
        /// SixDoF
        /// </summary>
        SixDoF
    }

}
