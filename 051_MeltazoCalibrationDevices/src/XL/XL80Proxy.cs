namespace Meltazo.Calibration.Devices.XL
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.IO;
    using System.Threading;
    using System.Threading.Tasks;
    using Meltazo.Calibration.Devices.Infrastructure;
    using Meltazo.IO;
    using IOException = Meltazo.IO.IOException;
    using Meltazo.IO.Usb;

    /// <summary>
    /// Proxies communication with the XL-80 device.
    /// </summary>
    public class XL80Proxy : IXLProxy, IDisposable
    {
        /// <summary>
        /// Number of transfer buffers.
        /// </summary>
        private const int NumberOfBuffers = 25;

        /// <summary>
        /// The maximum transfer size.
        /// </summary>
        private const int MaximumTransferSize = 4096;

        /// <summary>
        /// Pipe factory used to create control and stream pipes.
        /// </summary>
        private BasePipeFactory m_pipeFactory;

        /// <summary>
        /// The stream interface.
        /// </summary>
        private UsbTmcStreamInterface m_usbTmcStream;

        /// <summary>
        /// Command interface to perform low-level communication with.
        /// </summary>
        private UsbTmcInterface m_commandInterface;

        /// <summary>
        /// The usb device.
        /// </summary>
        private UsbIOInterface m_device;

        /// <summary>
        /// The FPGA version.
        /// </summary>
        private Version m_fpgaVersion;

        /// <summary>
        /// The CCA version.
        /// </summary>
        private Version m_pcbVersion;

        /// <summary>
        /// The Firmware version.
        /// </summary>
        private Version m_firmwareVerison;

        /// <summary>
        /// The initial timestamp.
        /// </summary>
        private ulong m_timestamp;

        /// <summary>
        /// The streaming task.
        /// </summary>
        private Task m_streamingTask;

        /// <summary>
        /// Used to determine if the proxy is disposed.
        /// </summary>
        private bool disposed;

        /// <summary>
        /// Initializes a new instance of the <see cref="XL80Proxy"/> class.
        /// </summary>
        /// <param name="path">The device path.</param>
        /// <param name="pipeFactory">Pipe factory used to create control and stream pipes.</param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "1")]
        public XL80Proxy(string path, BasePipeFactory pipeFactory)
        {
            Guard.ArgumentNotNullOrEmpty(path, "path");
            Guard.ArgumentNotNull(pipeFactory, "pipeFactory");

            IControlPipe control = pipeFactory.CreateControl(path);
            m_device = new UsbIOInterface(path, control);
            m_pipeFactory = pipeFactory;
        }

        /// <summary>
        /// Gets the packet stream length in bytes.
        /// </summary>
        public long PacketStreamLength
        {
            get { return PacketStream.Length; }
        }

        /// <summary>
        /// Gets the sample rate of the XL device.
        /// </summary>
        public double SampleRate
        {
            // XL-80 runs at ten times the XL-30 rate, matching its ten increments per packet.
            get { return 50000; }
        }

        /// <summary>
        /// Gets the path of the hardware.
        /// </summary>
        public string Path
        {
            get { return m_device.DevicePathName; }
        }

        /// <summary>
        /// Initalizes the hardware.
        /// </summary>
        public void Initialize()
        {
            // A failed acquire throws IOException, which is the only failure the connector skips
            // over to try the next path.
            if (!m_device.AcquireDevice())
            {
                throw new IOException();
            }

            // A nonzero configuration is cleared first so the interface is added to an
            // unconfigured device.
            if (m_device.GetConfiguration() != 0)
            {
                m_device.UnconfigureDevice();
            }

            // The interface must be added before SetConfiguration, and the command interface opens
            // its pipes only after that.
            m_device.AddInterface(0, 0, MaximumTransferSize);
            m_device.SetConfiguration(0);
            m_commandInterface = new UsbTmcInterface(m_endianMarshaler);
            m_commandInterface.Initialize(m_pipeFactory, Path);

            // Streaming mode and channel mode must be set, in this order, before StartStreaming
            // reads packets.
            SetStream();
            SetConfigureFilter();
        }

        /// <summary>
        /// Sends a message to streaming endpoint.
        /// </summary>
        private void SetStream()
        {
            byte[] payload = new byte[] { 0x04 }; // Stream Continous Data
            m_commandInterface.SendDeviceDependentCommand(XLCommandCodes.SET_STREAM, payload);
        }

        /// <summary>
        /// Sends a message to configure the streaming endpoint.
        /// </summary>
        private void SetConfigureFilter()
        {
            byte[] payload = new byte[] { 0x01 }; // Synchronous Channels
            m_commandInterface.SendDeviceDependentCommand(XLCommandCodes.SET_CONFIGURE_FILTER, payload);
        }

        /// <summary>
        /// Closes the hardware.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
        public void Close()
        {
            // Teardown order is stream, then command interface, then device, so no pipe outlives
            // its device.
            if (m_usbTmcStream != null)
            {
                m_usbTmcStream.Dispose();
                m_usbTmcStream = null;
            }

            if (m_commandInterface != null)
            {
                m_commandInterface.Dispose();
                m_commandInterface = null;
            }

            UsbIOInterface device = m_device;
            m_device = null;
            if (device != null)
            {
                device.ReleaseDevice();
                device.Dispose();
            }

            // The streaming task is waited on for at most one second after its pipes are gone; any
            // fault is swallowed so Close does not throw from here.
            if (m_streamingTask != null)
            {
                try
                {
                    m_streamingTask.Wait(1000);
                }
                catch
                {
                }
            }
        }

        /// <summary>
        /// Start the packet stream.
        /// </summary>
        /// <param name="token">A cancellation token.</param>
        /// <returns>An awaitable task.</returns>
        public Task StartStreaming(CancellationToken token)
        {
            // A new stream interface is built on each call; a second call replaces the field
            // without disposing the first.
            m_usbTmcStream = new UsbTmcStreamInterface(m_pipeFactory, Path, EP2In, MaximumTransferSize, NumberOfBuffers, m_endianMarshaler);
            m_streamingTask = m_usbTmcStream.StartStreaming(token);
            return m_streamingTask;
        }

        /// <summary>
        /// Clear the hardware errors.
        /// </summary>
        public void ClearErrors()
        {
            m_commandInterface.SendDeviceDependentCommand(XLCommandCodes.SET_CLEAR_ERRORS);
        }

        /// <summary>
        /// Reads the serial number from the connected device.
        /// </summary>
        /// <returns>The serial number of the device.</returns>
        public string ReadSerialNumber()
        {
            return m_device.GetSerialNumber();
        }

        /// <summary>
        /// Reads the manufacturer string from the connected device.
        /// </summary>
        /// <returns>The device manufacturer string.</returns>
        public string ReadManufacturer()
        {
            return m_device.GetManufacturer();
        }

        /// <summary>
        /// Reads the product string from the connected device.
        /// </summary>
        /// <returns>The product string.</returns>
        public string ReadProduct()
        {
            return m_device.GetProduct();
        }

        /// <summary>
        /// Reads the device release version from the connected device.
        /// </summary>
        /// <returns>The device release version.</returns>
        public Version ReadDeviceRelease()
        {
            // High byte is major and low byte minor; for example 0x0102 gives 1.2.
            ushort bcd = m_device.GetDeviceDescriptor().DeviceReleaseNumber;
            int minor = bcd & 0xFF;
            int major = (bcd & 0xFF00) >> 8;
            return new Version(major, minor);
        }

        /// <summary>
        /// Reads the firmware version from the connected device.
        /// </summary>
        /// <returns>The firmware version.</returns>
        public Version ReadFpgaVersion()
        {
            // Version data is read once; any of the three getters fills all three fields.
            if (m_fpgaVersion == null)
            {
                ReadVersionInfo();
            }

            return m_fpgaVersion;
        }

        /// <summary>
        /// Reads the firmware version from the connected device.
        /// </summary>
        /// <returns>The firmware version.</returns>
        public Version ReadPcbVersion()
        {
            if (m_pcbVersion == null)
            {
                ReadVersionInfo();
            }

            return m_pcbVersion;
        }

        /// <summary>
        /// Reads the firmware version from the connected device.
        /// </summary>
        /// <returns>THe firmware version.</returns>
        public Version ReadFirmwareVersion()
        {
            if (m_firmwareVerison == null)
            {
                ReadVersionInfo();
            }

            return m_firmwareVerison;
        }

        /// <summary>
        /// Read the version.
        /// </summary>
        private void ReadVersionInfo()
        {
            // Empty versions are stored first, so a failed command leaves these in place instead
            // of being retried.
            m_fpgaVersion = new Version();
            m_firmwareVerison = new Version();
            m_pcbVersion = new Version();

            m_commandInterface.SendDeviceDependentCommand(XLCommandCodes.GET_VERSION_INFO);

            byte[] info = new byte[8];
            m_commandInterface.ReadDeviceDependentResponse(info, 0, info.Length);
            // Uses bytes 4 to 7: a 16-bit firmware word, then PCB and FPGA bytes.
            ushort firmwareWord = BitConverter.ToUInt16(info, 4);

            // see XL-30 Ethernet Interface specification SG-07-1604 for decodation
            int major = firmwareWord & 0x00FF;
            // For example, a word of 0x2305 gives Version(2, 3, 5).
            int minor = (firmwareWord & 0x0F00) >> 8;
            int build = (firmwareWord & 0xF000) >> 12;
            m_firmwareVerison = new Version(build, minor, major);
            m_pcbVersion = new Version(info[6], 0);
            m_fpgaVersion = new Version(info[7], 0);
        }

        /// <summary>
        /// Reads the calibration date.
        /// </summary>
        /// <returns>The calibration date.</returns>
        public DateTime ReadCalibrationDate()
        {
            // A string that is not a culture-neutral date makes Parse throw FormatException.
            return DateTime.Parse(m_device.GetString(XLStringDescriptorIndex.CalibrationDate), CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Reads the calibration organization.
        /// </summary>
        /// <returns>The calibration organization.</returns>
        public string ReadCalibrationOrganization()
        {
            return m_device.GetString(XLStringDescriptorIndex.CalibrationOrganization);
        }

        /// <summary>
        /// Reads the certificate number.
        /// </summary>
        /// <returns>The certificate number.</returns>
        public string ReadCertificateNumber()
        {
            return m_device.GetString(XLStringDescriptorIndex.CertificateNumber);
        }

        /// <summary>
        /// Reads the calibration vacuum wavelength in microns.
        /// </summary>
        /// <returns>The vacuum wavelength.</returns>
        public double ReadVacuumWavelength()
        {
            return 0.632990577;
        }

        /// <summary>
        /// Reads a buffer from the interferometer.
        /// </summary>
        /// <param name="buffer">The frames buffer.</param>
        /// <param name="offset">The write offset.</param>
        /// <param name="count">The number of frames.</param>
        /// <returns>An awaitable task.</returns>
        public async Task<int> ReadAsync(XLFrame[] buffer, int offset, int count)
        {
            Guard.BufferArgumentInvalid(buffer, offset, count);

            // Integer division drops leftover frames; for example count 25 reads 2 packets (128
            // bytes), and a count under 10 asks for zero bytes.
            long num = count / XL80Packet.NumberOfFrames * XL80Packet.Length;
            byte[] myBuffer = new byte[num];
            int length = await this.PacketStream.ReadAsync(myBuffer, 0, myBuffer.Length).ConfigureAwaitWithDefault();

            // A partial trailing packet is dropped, not carried into the next read.
            int numberOfPackets = length / XL80Packet.Length;
            int indexOfFrame = offset;

            for (int i = 0; i < numberOfPackets; i++)
            {
                XL80Packet packet = XL80Packet.Unmarshal(myBuffer, i * XL80Packet.Length);
                long position = packet.FullPosition;

                // Each increment is a delta on the running position, so the first frame is the
                // full position plus the first increment, not the full position alone.
                for (int j = 0; j < packet.Increments.Length; j++)
                {
                    position += packet.Increments[j].Position;
                    buffer[indexOfFrame] = new XLFrame
                    {
                        Status = packet.LaserStatus,
                        SignalStrength = packet.SignalStrength,
                        Count = position,
                        TriggerKind = packet.Increments[j].TriggerKind,
                        TriggerTime = packet.Increments[j].TriggerTime / 1200.0,
                        Timestamp = m_timestamp++,
                    };

                    indexOfFrame++;
                }
            }

            // Returns ten frames per whole packet; the buffer must have that many slots from
            // offset.
            return numberOfPackets * XL80Packet.NumberOfFrames;
        }

        /// <summary>
        /// Disposes the instance.
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Disposes the instance.
        /// </summary>
        /// <param name="disposing">True if disposing.</param>
        protected virtual void Dispose(bool disposing)
        {
            if (!disposed)
            {
                disposed = true;
                if (disposing)
                {
                    this.Close();
                }
            }
        }

        /// <summary>
        /// Gets the <see cref="IEndianMarshaler"/> to use for this instance.
        /// </summary>
        private readonly IEndianMarshaler m_endianMarshaler = LittleEndianMarshaler.CreateInstance();

        /// <summary>
        /// Gets the packet stream.
        /// </summary>
        private Stream PacketStream
        {
            // Throws NullReferenceException until StartStreaming has run.
            get { return this.m_usbTmcStream.Stream; }
        }

        /// <summary>
        /// Gets the address for the Bulk-In endpoint.
        /// </summary>
        private byte EP2In = 0x82;
    }
}
