namespace Meltazo.Calibration.Devices.XC
{
    /// <summary>
    /// Indicies of string descriptor fields in XC device.
    /// </summary>
    public static class XCStringDescriptorIndex
    {
        /// <summary>
        /// Indices 4 to 6 match the XL and XM tables; the XM table adds 7 and 8.
        /// </summary>
        public const int CalibrationDate = 4;

        public const int CalibrationOrganization = 5;

        public const int CertificateNumber = 6;
    }
}
