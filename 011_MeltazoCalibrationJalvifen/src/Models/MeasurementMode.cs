namespace Meltazo.Calibration.Jalvifen.Models
{
    /// <summary>
    /// Ordinal values follow declaration order. Inserting a member in the middle renumbers the
    /// later ones, which changes any stored or compared numbers.
    /// </summary>
    public enum MeasurementMode
    {
        /// <summary>
        /// Linear measurement.
        /// </summary>
        Linear,

        /// <summary>
        /// Angular measurement.
        /// </summary>
        Angular,

        /// <summary>
        /// Straightness measurement.
        /// </summary>
        StraightnessShort,

        /// <summary>
        /// Straightness measurement (long range).
        /// </summary>
        StraightnessLong,

        /// <summary>
        /// Multi-axis measurement. Such as Ballbar
        /// </summary>
        MultiAxis,
    }
}
