namespace Meltazo.Calibration.Devices.XC
{
    /// <summary>
    /// XC Product ID values in the firmware.
    /// </summary>
    public enum XCProductId
    {
        /// <summary>
        /// The XC30 value (21) is greater than the XC80 value (20), so do not order products by
        /// this number.
        /// </summary>
        Unknown = 0,
        XC30 = 21,
        XC80 = 20
    }
}
