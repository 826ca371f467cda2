namespace Meltazo.Calibration.XLLaserSystem.Compensation
{
    /// <summary>
    /// Encapsulates the XC ports.
    /// </summary>
    public enum XCSensorPort
    {
        /// <summary>
        /// Air temperature.
        /// </summary>
        AT = 0,
        /// <summary>
        /// Material temperature 1.
        /// </summary>
        MT1 = 1,
        /// <summary>
        /// Material temperature 2.
        /// </summary>
        MT2 = 2,
        /// <summary>
        /// Material temperature 3.
        /// </summary>
        MT3 = 3,
        /// <summary>
        /// Air pressure.
        /// </summary>
        AP = 4,
        /// <summary>
        /// Relative humidity.
        /// </summary>
        RH = 5
    }
}
