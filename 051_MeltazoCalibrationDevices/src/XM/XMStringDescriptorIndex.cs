namespace Meltazo.Calibration.Devices.XM
{
    /// <summary>
    /// Indicies of string descriptor fields in XM device.
    /// </summary>
    public static class XMStringDescriptorIndex
    {
        public const int CalibrationDate = 4;

        public const int CalibrationOrganization = 5;

        public const int CertificateNumber = 6;

        /// <summary>
        /// Indices 7 and 8 exist only on XM, where they describe the paired receiver.
        /// </summary>
        public const int ReceiverAddress = 7;

        public const int ReceiverSerialNumber = 8;
    }
}
