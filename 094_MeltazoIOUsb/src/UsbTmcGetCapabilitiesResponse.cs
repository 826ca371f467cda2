namespace Meltazo.IO.Usb
{
    /// <summary>
    /// The answer to GET_CAPABILITIES: status, USBTMC release and the interface and device
    /// capability bits.
    /// </summary>
    public class UsbTmcGetCapabilitiesResponse
    {
        public UsbTmcGetCapabilitiesResponse(byte[] response)
        {
            Status = (UsbTmcStatus)response[0];
            BcdUsbTmc = System.BitConverter.ToUInt16(response, 2);
            InterfaceCapabilities = (UsbTmcInterfaceCapabilities)response[4];
            DeviceCapabilitiesW = (UsbTmcDeviceCapabilities)response[5];
        }

        public UsbTmcStatus Status { get; private set; }

        public ushort BcdUsbTmc { get; private set; }

        public UsbTmcInterfaceCapabilities InterfaceCapabilities { get; private set; }

        public UsbTmcDeviceCapabilities DeviceCapabilitiesW { get; private set; }
    }
}
