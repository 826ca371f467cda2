namespace Meltazo.IO.Usb
{
    /// <summary>
    /// A USBTMC instrument on the USBIO driver: the device requests of the USBTMC class
    /// (capabilities and the indicator pulse); messages go through UsbTmcInterface.
    /// </summary>
    public class UsbTmcDevice : UsbIODevice
    {
        // USBTMC class requests (USBTMC 1.0, table 15) and the length of the capabilities answer.
        private const byte GetCapabilitiesRequest = 7;
        private const byte IndicatorPulseRequest = 64;
        private const int GetCapabilitiesLength = 0x18;

        public UsbTmcDevice(string path)
            : base(path)
        {
        }

        public UsbTmcGetCapabilitiesResponse GetCapabilities(int interfaceIndex)
        {
            byte[] response = new byte[GetCapabilitiesLength];
            this.ClassOrVendorInRequest(InterfaceRequest(GetCapabilitiesRequest, interfaceIndex), response);
            return new UsbTmcGetCapabilitiesResponse(response);
        }

        public UsbTmcStatus PulseIndicator(int interfaceIndex)
        {
            byte[] response = new byte[1];
            this.ClassOrVendorInRequest(InterfaceRequest(IndicatorPulseRequest, interfaceIndex), response);
            return (UsbTmcStatus)response[0];
        }

        private static UsbIOClassOrVendorRequest InterfaceRequest(byte request, int interfaceIndex)
        {
            return new UsbIOClassOrVendorRequest
            {
                Type = UsbIORequestType.Class,
                Recipient = UsbIORequestRecipient.Interface,
                Request = request,
                Index = (ushort)interfaceIndex,
            };
        }
    }
}
