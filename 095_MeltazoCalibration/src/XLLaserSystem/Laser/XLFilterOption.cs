namespace Meltazo.Calibration.XLLaserSystem.Laser
{
    /// <summary>
    /// Encapsulates the filter option.
    /// </summary>
    public enum XLFilterOption
    {
        /// <summary>
        /// No filter.
        /// </summary>
        None,
        /// <summary>
        /// Filter corner frequency is 25 kHz.
        /// </summary>
        CornerFrequency25kHz,
        /// <summary>
        /// Filter corner frequency is 3 kHz.
        /// </summary>
        CornerFrequency3kHz,
    }
}
