/*
 * Drives a configurator device through USB class requests sent to the device recipient. The
 * connector calls Initialize before handing the proxy out; it resets and checks the device, adds
 * an interface, selects the configuration and reads the paired address. The other methods send
 * request 1 to connect to a receiver address, 2 to query connection state, 3 to read the stored
 * receiver configuration and 4 to write it. The configuration travels as UTF-8 JSON framed by
 * ReceiverConfigurationEepromLayout.
 */
using Newtonsoft.Json;
using Meltazo.IO;
using Meltazo.IO.Usb;
using System;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Text;
using System.Threading.Tasks;

namespace Meltazo.Calibration.Devices.XM.Configurator
{
    public class XM60ConfiguratorProxy : IXM60ConfiguratorProxy
    {
        private const int BluetoothAddressLength = 12;
        private const int MaximumLengthOfBluetoothFriendlyName = 248;
        private UsbIOInterface m_device;

        public XM60ConfiguratorProxy(UsbIOInterface device)
        {
            Guard.ArgumentNotNull(device, nameof(device));

            m_device = device;
        }

        public string PairedAddress { get; private set; }

        public void Initialize()
        {
            // A device left in a non-zero configuration is unconfigured before its descriptor is
            // checked and it is configured again.
            if (m_device.GetConfiguration() != 0)
            {
                m_device.UnconfigureDevice();
            }

            var descriptor = m_device.GetDeviceDescriptor();
            // Any product ID other than 0x0035 throws NotSupportedException, which the connector
            // does not catch as it does IOException.
            if (descriptor.IdProduct != 0x0035)
            {
                throw new NotSupportedException();
            }

            m_device.AddInterface(0, 0, 4096);
            m_device.SetConfiguration(0);

            PairedAddress = m_device.GetString(4);
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public void ConnectToReceiver(string address)
        {
            Guard.ArgumentNotNullOrEmpty(address, nameof(address));

            // The address must be exactly 12 characters. It is sent as 12 ASCII bytes with Value
            // carrying that length, and any non-ASCII character goes out as '?'.
            if (address.Length != BluetoothAddressLength)
            {
                throw new ArgumentException("Address has invalid length", nameof(address));
            }

            var request = new UsbIOClassOrVendorRequest
            {
                Type = UsbIORequestType.Class,
                Recipient = UsbIORequestRecipient.Device,
                Request = 1,
                Index = 0,
                Value = BluetoothAddressLength
            };

            var bytes = Encoding.ASCII.GetBytes(address);
            m_device.ClassOrVendorOutRequest(request, bytes);
        }

        public ReceiverConfiguration ReadReceiverConfiguration()
        {
            var request = new UsbIOClassOrVendorRequest
            {
                Type = UsbIORequestType.Class,
                Recipient = UsbIORequestRecipient.Device,
                Request = 3,
                Index = 0
            };

            var bytes = new byte[512];
            m_device.ClassOrVendorInRequest(request, bytes);
            // The image follows ReceiverConfigurationEepromLayout: a 2-byte length, the content
            // from byte 2 and a Fletcher-16 checksum in the last two bytes; a length of 100 means
            // content bytes 2–101 and the checksum at 510–511.
            var length = BitConverter.ToUInt16(bytes, 0);
            if (length > bytes.Length - 4)
            {
                throw new InvalidDataException("Invalid length");
            }

            // The stored length must fit the image; it comes first, and the checksum over that many
            // content bytes must match the last two bytes.
            var expected = VerificationAlgorithms.Fletcher16Algorithm(bytes, 2, length);
            var actual = BitConverter.ToUInt16(bytes, bytes.Length - 2);
            if (expected != actual)
            {
                throw new InvalidDataException("Invalid checksum");
            }

            var text = Encoding.UTF8.GetString(bytes, 2, length);

            var settings = new JsonSerializerSettings
            {
                StringEscapeHandling = StringEscapeHandling.EscapeHtml
            };

            return JsonConvert.DeserializeObject<ReceiverConfiguration>(text, settings);
        }

        public int WriteReceiverConfiguration(ReceiverConfiguration configuration)
        {
            var request = new UsbIOClassOrVendorRequest
            {
                Type = UsbIORequestType.Class,
                Recipient = UsbIORequestRecipient.Device,
                Request = 4,
                Index = 0,
                Value = 512
            };

            var scratch = new JsonSerializerSettings
            {
                DefaultValueHandling = DefaultValueHandling.Ignore
            };
            // Properties holding their default value are left out of the JSON, which keeps it
            // shorter against the 508-byte limit.
            string text = JsonConvert.SerializeObject(configuration, scratch);

            byte[] bytes;
            using (var stream = new MemoryStream())
            {
                var textBytes = Encoding.UTF8.GetBytes(text);
                stream.Write(textBytes, 0, textBytes.Length);
                // GetBytes reads from the stream's current position using its full length, so
                // without the rewind it would read nothing after the write; JSON longer than 508
                // bytes throws ArgumentException there.
                stream.Seek(0, SeekOrigin.Begin);
                bytes = ReceiverConfigurationEepromLayout.GetBytes(stream);
            }

            return m_device.ClassOrVendorOutRequest(request, bytes);
        }

        public bool IsReceiverConnected()
        {
            var request = new UsbIOClassOrVendorRequest
            {
                Type = UsbIORequestType.Class,
                Recipient = UsbIORequestRecipient.Device,
                Request = 2,
                Index = 0
            };

            // Only a byte exactly equal to 1 counts as connected; 3 returns false even though bit
            // 0 is set.
            var bytes = new byte[1];
            m_device.ClassOrVendorInRequest(request, bytes);

            // bit 0 of first used to represent connected state
            return bytes[0] == 1;
        }

        public Task<string> DiscoverAddressOfReceiver(string serialNumber)
        {
            return Task.FromResult(string.Empty);
        }
    }
}
