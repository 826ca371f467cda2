/*
 * Builds, in m_config, the list of interfaces that SetConfiguration sends, and reads device and
 * string descriptors through m_pipe's GetDescriptor. AddInterface writes into the next free slot
 * of m_config and raises its count, so the list keeps call order. Both readers fill a local byte
 * array and parse it at fixed offsets. A short answer raises InvalidDataException.
 */
using System;
using System.Text;

namespace Meltazo.IO.Usb
{
    /// <summary>
    /// Descriptor reads and the interface list of the configuration that SetConfiguration sends.
    /// </summary>
    public partial class UsbIOInterface
    {
        private const byte DeviceDescriptorType = 1;
        private const byte StringDescriptorType = 3;
        private const int DeviceDescriptorLength = 18;

        /// <summary>
        /// Adds an interface to the configuration sent by SetConfiguration; returns the number of
        /// interfaces added. At most 32 fit.
        /// </summary>
        public Int32 AddInterface(Int32 interfaceIndex, Int32 alternateSettingIndex, Int32 maximumTransferSize)
        {
            // The check runs before the write, so the call that would go past MaxInterfaces throws
            // and leaves the list unchanged.
            if (m_config.NbOfInterfaces >= UsbIOConfigurationRequest.MaxInterfaces)
                throw new InvalidOperationException();

            UsbIOInterfaceSetting setting = new UsbIOInterfaceSetting();
            setting.InterfaceIndex = (UInt16)interfaceIndex;
            setting.AlternateSettingIndex = (UInt16)alternateSettingIndex;
            setting.MaximumTransferSize = (UInt32)maximumTransferSize;
            // The new setting goes at index NbOfInterfaces and the count then grows by one. With
            // two interfaces already added, the third lands at index 2 and the method returns 3.
            m_config[m_config.NbOfInterfaces] = setting;
            m_config.NbOfInterfaces++;
            return m_config.NbOfInterfaces;
        }

        /// <summary>
        /// Reads the 18-byte device descriptor (fields little-endian).
        /// </summary>
        public UsbDeviceDescriptor GetDeviceDescriptor()
        {
            Byte[] d = new Byte[DeviceDescriptorLength];
            UsbIODescriptorRequest request = new UsbIODescriptorRequest();
            request.Recipient = UsbIORequestRecipient.Device;
            request.DescriptorType = DeviceDescriptorType;

            // Any byte count other than exactly 18 is rejected, so the fixed offsets below always
            // read inside a full descriptor.
            if (m_pipe.GetDescriptor(request, d) != DeviceDescriptorLength)
                throw new System.IO.InvalidDataException();

            UsbDeviceDescriptor descriptor = new UsbDeviceDescriptor();
            descriptor.bLength = d[0];
            descriptor.bDescriptorType = d[1];
            // Two-byte fields are read with BitConverter, which matches the descriptor's
            // little-endian order on little-endian machines.
            descriptor.bcdUSB = BitConverter.ToUInt16(d, 2);
            descriptor.bDeviceClass = d[4];
            descriptor.bDeviceSubClass = d[5];
            descriptor.bDeviceProtocol = d[6];
            descriptor.bMaxPacketSize0 = d[7];
            descriptor.idVendor = BitConverter.ToUInt16(d, 8);
            descriptor.idProduct = BitConverter.ToUInt16(d, 10);
            descriptor.bcdDevice = BitConverter.ToUInt16(d, 12);
            descriptor.iManufacturer = d[14];
            descriptor.iProduct = d[15];
            descriptor.iSerialNumber = d[16];
            descriptor.bNumConfigurations = d[17];
            return descriptor;
        }

        /// <summary>
        /// Reads string descriptor <paramref name="index"/> in the language given; the text is
        /// UTF-16LE after the two-byte header.
        /// </summary>
        public String GetString(Int32 index, Int32 languageId)
        {
            Byte[] d = new Byte[255];
            UsbIODescriptorRequest request = new UsbIODescriptorRequest();
            request.Recipient = UsbIORequestRecipient.Device;
            request.DescriptorType = StringDescriptorType;
            request.DescriptorIndex = (Byte)index;
            request.LanguageId = (UInt16)languageId;

            // The length is the smaller of the bytes written and the descriptor's own length byte
            // d[0]. For example, 10 bytes written with d[0] equal to 8 gives 8, which leaves 6
            // bytes of text, or 3 UTF-16 characters. If nothing is written, d[0] is still 0, so
            // the length is 0.
            Int32 length = Math.Min(m_pipe.GetDescriptor(request, d), d[0]);
            // Below two bytes even the header is missing, and the length - 2 below would go
            // negative.
            if (length < 2)
                throw new System.IO.InvalidDataException();

            return Encoding.Unicode.GetString(d, 2, length - 2);
        }
    }
}
