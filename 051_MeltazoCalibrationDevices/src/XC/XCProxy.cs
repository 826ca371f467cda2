/*
 * Drives one XC unit over USB. Initialize acquires the device at a path, resets its configuration,
 * reads the product id, opens a USB TMC channel for command and response exchanges, and binds an
 * interrupt reader for port notifications. Sensor reads send a device-dependent command and
 * unmarshal a 20-byte reply. String properties come from USB string descriptors, and version data
 * is fetched in one exchange and cached. AwaitNotification turns a single 2-byte interrupt read
 * into a task yielding a port number.
 */
using Meltazo.IO.Usb;
using Meltazo.Calibration.Devices.Infrastructure;
using System;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.Globalization;
using Meltazo.IO;
using IOException = Meltazo.IO.IOException;
using System.Threading.Tasks;

namespace Meltazo.Calibration.Devices.XC
{
    public class XCProxy : IXCProxy, IDisposable
    {
        /// <summary>
        /// 130 is 0x82: endpoint 2 with the USB IN direction bit set.
        /// </summary>
        private const Int32 EP2In = 130;
        private IReadPipe m_interruptIn;
        private UsbTmcInterface m_usbTmc;
        private UsbIOInterface m_device;
        private Version m_fpgaVersion;
        private Version m_pcbVersion;
        private Version m_firmwareVerison;
        private bool disposed;

        /// <summary>
        /// Must run before any other member, because every read uses the device, TMC and reader
        /// objects created here.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")]
        public void Initialize(BasePipeFactory factory, string path)
        {
            Guard.ArgumentNotNull(factory, "factory");
            Guard.ArgumentNotNullOrEmpty(path, "path");

            Path = path;

            IControlPipe controlPipe = factory.CreateControl(path);
            UsbIOInterface device = new UsbIOInterface(path, controlPipe);

            // On failure the device wrapper is disposed before the IOException is thrown, and the
            // fields stay unset.
            if (!device.AcquireDevice())
            {
                device.Dispose();
                throw new IOException();
            }

            m_device = device;
            // Unconfigures only when a configuration is already active, then adds interface 0 with
            // a 4096-byte size and selects configuration 0.
            if (m_device.GetConfiguration() != 0)
            {
                m_device.UnconfigureDevice();
            }

            m_device.AddInterface(0, 0, 4096);
            m_device.SetConfiguration(0);
            // The product id comes from the device descriptor; XCDevice uses it to choose its
            // sensor layout.
            ProductId = (XCProductId)m_device.GetDeviceDescriptor().IdProduct;
            
            m_usbTmc = new Infrastructure.UsbTmcInterface(LittleEndianMarshaler.CreateInstance());
            m_usbTmc.Initialize(factory, path);

            // Interrupt IN reader, bound and reset before any AwaitNotification call.
            m_interruptIn = factory.CreateReader(path, EP2In, 1);
            m_interruptIn.Bind();
            m_interruptIn.ResetPipe();
        }

        /// <summary>
        /// m_device is cleared before it is released, and m_usbTmc is cleared after disposal, so a
        /// second call finds both null and does nothing.
        /// </summary>
        public void Close()
        {
            var device = m_device;
            m_device = null;

            if (m_usbTmc != null)
            {
                m_usbTmc.Dispose();
                m_usbTmc = null;
            }

            if (device != null)
            {
                device.ReleaseDevice();
                device.Dispose();
            }
        }

        public String Path { get; private set; }

        public XCProductId ProductId { get; private set; }

        public String ReadSerialNumber()
        {
            return m_device.GetSerialNumber();
        }

        public String ReadManufacturer()
        {
            return m_device.GetManufacturer();
        }

        public String ReadProduct()
        {
            return m_device.GetProduct();
        }

        /// <summary>
        /// The major number is the high byte and the minor number the low byte, so a release number
        /// of 0x0203 gives version 2.3.
        /// </summary>
        public Version ReadDeviceRelease()
        {
            UInt16 release = m_device.GetDeviceDescriptor().DeviceReleaseNumber;
            Int32 minorVersion = release & 0x0000_00FF;
            Int32 majorVersion = (release & 0x0000_FF00) >> 8;
            return new Version(majorVersion, minorVersion);
        }

        public Version ReadFpgaVersion()
        {
            if (m_fpgaVersion == null)
                ReadVersionInfo();

            return m_fpgaVersion;
        }

        public Version ReadPcbVersion()
        {
            if (m_pcbVersion == null)
                ReadVersionInfo();

            return m_pcbVersion;
        }

        public Version ReadFirmwareVersion()
        {
            if (m_firmwareVerison == null)
                ReadVersionInfo();

            return m_firmwareVerison;
        }

        /// <summary>
        /// The fields are set to empty versions first. If the exchange then throws, they stay
        /// non-null, and later Read calls return 0.0 without retrying.
        /// </summary>
        private void ReadVersionInfo()
        {
            m_fpgaVersion = new Version();
            m_firmwareVerison = new Version();
            m_pcbVersion = new Version();

            m_usbTmc.SendDeviceDependentCommand(XCCommandCodes.GET_VERSION_INFO);

            byte[] response = new byte[8];
            m_usbTmc.ReadDeviceDependentResponse(response, 0, response.Length);
            // The firmware word packs major into the top 4 bits, minor into the next 4 and
            // revision into the low byte, so 0x1203 gives 1.2.3. Bytes 6 and 7 hold the PCB and
            // FPGA major numbers.
            UInt16 version = BitConverter.ToUInt16(response, 4);
            Int32 revision = version & 0x000000FF;
            Int32 minor = (version & 0x00000F00) >> 8;
            Int32 major = (version & 0x0000F000) >> 12;

            m_firmwareVerison = new Version(major, minor, revision);

            m_pcbVersion = new Version(response[6], 0);
            m_fpgaVersion = new Version(response[7],0);
        }

        public DateTime ReadCalibrationDate()
        {
            // Parsed with the invariant culture, so the result does not depend on the host locale.
            // A string that does not parse throws FormatException.
            return DateTime.Parse(m_device.GetString(XCStringDescriptorIndex.CalibrationDate), CultureInfo.InvariantCulture);
        }

        public string ReadCalibrationOrganization()
        {
            return m_device.GetString(XCStringDescriptorIndex.CalibrationOrganization);
        }

        public string ReadCertificateNumber()
        {
            return m_device.GetString(XCStringDescriptorIndex.CertificateNumber);
        }

        public RcuSensorUpdate ReadAirTemperature()
        {
            return ReadRcuSensor(XCCommandCodes.GET_PORT_AT);
        }

        public RcuSensorUpdate ReadAirPressure()
        {
            return ReadRcuSensor(XCCommandCodes.GET_PORT_AP);
        }

        public HumiditySensorUpdate ReadLocalHumidity()
        {
            byte[] buffer = new byte[20];
            // Uses the same 20-byte exchange as the RCU reads, but the reply is unmarshalled as a
            // humidity update.
            SendCommand(XCCommandCodes.GET_PORT_RH, buffer);
            return HumiditySensorUpdateMarshaler.Unmarshal(buffer, 0);
        }

        /// <summary>
        /// Each call starts a new 2-byte interrupt read. Byte 1 carries the port number and byte 0
        /// is not used.
        /// </summary>
        public Task<XCPortNumber> AwaitNotification()
        {
            var tcs = new TaskCompletionSource<XCPortNumber>();
            var data = new byte[2];

            m_interruptIn.ReadAsync(data, 0, data.Length).ContinueWith(x =>
            {
                // If the read faults or is cancelled, the returned task faults or is cancelled in
                // the same way.
                if (x.IsFaulted)
                {
                    tcs.SetException(x.Exception.InnerExceptions);
                    return;
                }
                if (x.IsCanceled)
                {
                    tcs.SetCanceled();
                    return;
                }
                // The byte is cast straight to the enum without a range check, so an unknown value
                // passes through and XCDevice ignores it.
                var port = (Int32)data[1];
                tcs.SetResult((XCPortNumber)port);
            });

            return tcs.Task;
        }

        private RcuSensorUpdate ReadRcuSensor(UInt32 port)
        {
            var buffer = new byte[20];
            SendCommand(port, buffer);
            return RcuSensorUpdateMarshaler.Unmarshal(buffer, 0);
        }

        /// <summary>
        /// Sends the command, then reads the reply into the buffer. It returns the byte count from
        /// the TMC read, which the callers ignore.
        /// </summary>
        private Int32 SendCommand(UInt32 command, Byte[] buffer)
        {
            m_usbTmc.SendDeviceDependentCommand(command);
            return m_usbTmc.ReadDeviceDependentResponse(buffer, 0, buffer.Length);
        }

        public RcuSensorUpdate ReadMaterialTemperature1()
        {
            return ReadRcuSensor(XCCommandCodes.GET_PORT_MT1);
        }

        public RcuSensorUpdate ReadMaterialTemperature2()
        {
            return ReadRcuSensor(XCCommandCodes.GET_PORT_MT2);
        }

        public RcuSensorUpdate ReadMaterialTemperature3()
        {
            return ReadRcuSensor(XCCommandCodes.GET_PORT_MT3);
        }

        public void Dispose()
        {
            Dispose(true);
            System.GC.SuppressFinalize(this);
        }

        /// <summary>
        /// The first call closes the device; later calls do nothing.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!this.disposed)
            {
                this.disposed = true;

                if (disposing)
                {
                    Close();
                }
            }
        }
    }
}
