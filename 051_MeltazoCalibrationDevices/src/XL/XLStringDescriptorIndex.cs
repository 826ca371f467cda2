namespace Meltazo.Calibration.Devices.XL
{
    /// <summary>
    /// Indicies of string descriptor fields in XL device.
    /// </summary>
    public static class XLStringDescriptorIndex
    {
        public const int CalibrationDate = 4;

        public const int CalibrationOrganization = 5;

        public const int CertificateNumber = 6;
    }
}
