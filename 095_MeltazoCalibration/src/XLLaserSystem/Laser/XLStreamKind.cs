namespace Meltazo.Calibration.XLLaserSystem.Laser
{
    /// <summary>
    /// Encapsulates the XL packet types.
    /// </summary>
    public enum XLStreamKind
    {
        /// <summary>
        /// No data.
        /// </summary>
        None,
        /// <summary>
        /// Standard data.
        /// </summary>
        Standard,
        /// <summary>
        /// Production data.
        /// </summary>
        Production,
    }
}
