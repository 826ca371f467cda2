namespace Meltazo.Calibration.XLLaserSystem.Laser
{
    /// <summary>
    /// Encapsulates the XL laser states.
    /// </summary>
    public enum XLLaserState
    {
        /// <summary>
        /// Power is on.
        /// </summary>
        PowerOn = 0,
        /// <summary>
        /// Super pre-heat.
        /// </summary>
        SuperPreheat = 1,
        /// <summary>
        /// Pre-heat.
        /// </summary>
        Preheat = 2,
        /// <summary>
        /// In frequency stabilization.
        /// </summary>
        StabilizingFrequency = 3,
        /// <summary>
        /// The system is stable.
        /// </summary>
        Stable = 7,
    }
}
