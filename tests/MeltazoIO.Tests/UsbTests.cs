/*
 * Tests UsbIOInterface against a fake control pipe. DescriptorPipe answers descriptor requests
 * from fixed bytes, keeps the last configuration request, and throws from AcquireDevice. The
 * interface reads the device descriptor and string descriptors through GetDescriptor and turns the
 * serial number's UTF-16 string into text. It builds a configuration request from the interfaces
 * added with AddInterface. The error test covers an empty language list, the limit of 32
 * interfaces, error-code mapping and endpoint direction checks on pipes.
 */
using System;
using System.IO;
using System.Text;
using Meltazo.IO.Usb;
using Xunit;

namespace MeltazoIO.Tests
{
    public class UsbTests
    {
        /// <summary>Answers the standard descriptor requests of a device with one serial-number string.</summary>
        class DescriptorPipe : IControlPipe
        {
            /// <summary>
            /// Holds the last request passed to SetConfiguration, for the asserts to read.
            /// </summary>
            public UsbIOConfigurationRequest Configured;
            /// <summary>
            /// When set, the language list is only its two-byte header with no language IDs.
            /// </summary>
            public bool NoLanguages;

            public int GetDescriptor(UsbIODescriptorRequest request, byte[] descriptor)
            {
                byte[] answer;
                // Type 1 is the USB device descriptor. Other requests are treated as string
                // descriptors, and index 0 is the language list.
                if (request.DescriptorType == 1)
                    answer = new byte[] { 18, 1, 0, 2, 0, 0, 0, 64, 0x34, 0x12, 0x78, 0x56, 0x10, 0x02, 0, 0, 3, 1 };
                else if (request.DescriptorIndex == 0)
                    answer = NoLanguages ? new byte[] { 2, 3 } : new byte[] { 4, 3, 0x09, 0x04 };
                else
                {
                    // The interface must ask in the first listed language, 0x0409.
                    Assert.Equal(0x0409, request.LanguageId);
                    // A string descriptor is a length byte, type 3, then UTF-16LE text.
                    var text = Encoding.Unicode.GetBytes("XL-0042");
                    answer = new byte[2 + text.Length];
                    answer[0] = (byte)answer.Length;
                    answer[1] = 3;
                    text.CopyTo(answer, 2);
                }
                // Copies no more than the caller's buffer holds and returns the count copied, so a
                // short buffer gets a truncated descriptor.
                int n = Math.Min(answer.Length, descriptor.Length);
                Array.Copy(answer, descriptor, n);
                return n;
            }

            public void SetConfiguration(UsbIOConfigurationRequest request) { Configured = request; }
            /// <summary>
            /// Throws so the test can check that the interface reports this as false.
            /// </summary>
            public void AcquireDevice() { throw new IOException(); }
            public void ReleaseDevice() { }
            public void CyclePort() { }
            public int GetStatus(UsbIORequestRecipient recipient, int index) { return 0; }
            public UsbIOConfigurationInfo GetConfigurationInfo() { return new UsbIOConfigurationInfo(); }
            public int GetConfiguration() { return 1; }
            public void UnconfigureDevice() { }
            public void ResetDevice() { }
            public int ClassOrVendorInRequest(UsbIOClassOrVendorRequest request, byte[] buffer) { return 0; }
            public int ClassOrVendorOutRequest(UsbIOClassOrVendorRequest request, byte[] buffer) { return 0; }
        }

        [Fact]
        public void InterfaceReadsDescriptorsAndConfigures()
        {
            var pipe = new DescriptorPipe();
            var device = new UsbIOInterface("usb#vid_1234", pipe);

            var descriptor = device.GetDeviceDescriptor();
            Assert.Equal(0x1234, descriptor.IdVendor);
            Assert.Equal(0x5678, descriptor.IdProduct);
            Assert.Equal(0x0210, descriptor.DeviceReleaseNumber);
            Assert.Equal("XL-0042", device.GetSerialNumber());
            Assert.Equal(string.Empty, device.GetProduct());   // string index 0: none
            Assert.False(device.AcquireDevice());             // an IOException reports false

            // The returned 1 matches the NbOfInterfaces checked after SetConfiguration. The 4096
            // comes back as interface 0's MaximumTransferSize.
            Assert.Equal(1, device.AddInterface(0, 0, 4096));
            device.SetConfiguration(1);
            Assert.Equal(1, pipe.Configured.ConfigurationIndex);
            Assert.Equal(1, pipe.Configured.NbOfInterfaces);
            Assert.Equal(4096u, pipe.Configured[0].MaximumTransferSize);
        }

        [Fact]
        public void UsbErrorPaths()
        {
            var device = new UsbIOInterface("usb#vid_1234", new DescriptorPipe { NoLanguages = true });
            // With no language ID to ask in, reading the serial number throws
            // InvalidDataException.
            Assert.Throws<InvalidDataException>(() => device.GetSerialNumber());
            // Indexes 0 to 31 are accepted; the 33rd interface is refused.
            for (int i = 0; i < 32; i++)
                device.AddInterface(i, 0, 64);
            Assert.Throws<InvalidOperationException>(() => device.AddInterface(32, 0, 64));

            Assert.Equal(UsbIOErrorCode.StallPid, UsbIOError.CheckError(unchecked((int)0xE0070004)));
            Assert.Equal(UsbIOErrorCode.None, UsbIOError.CheckError(unchecked((int)0x80070005)));
            // Bit 7 of a USB endpoint address marks IN. ReadPipe refuses OUT address 0x01, and
            // WritePipe refuses IN address 0x81.
            Assert.Throws<ArgumentOutOfRangeException>(() => new ReadPipe("usb#vid_1234", 0x01, 64));
            Assert.Throws<ArgumentOutOfRangeException>(() => new WritePipe("usb#vid_1234", 0x81, 64));
        }
    }
}
