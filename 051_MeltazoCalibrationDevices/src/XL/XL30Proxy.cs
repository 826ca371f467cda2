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
    /// Responsible for interfacing with the XL-30 hardware.
    /// </summary>
    public class XL30Proxy : IXLProxy, IDisposable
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
        /// Initializes a new instance of the <see cref="XL30Proxy"/> class.
        /// </summary>
        /// <param name="path">The device path.</param>
        /// <param name="pipeFactory">Pipe factory used to create control and stream pipes.</param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "1")]
        public XL30Proxy(string path, BasePipeFactory pipeFactory)
        {
            // The device path must be non-empty because it names both the control pipe and, later,
            // the command and stream pipes.
            Guard.ArgumentNotNullOrEmpty(path, "path");
            Guard.ArgumentNotNull(pipeFactory, "pipeFactory");

            // The control pipe is created here, but the device is not acquired until Initialize,
            // so a constructed proxy holds no claim on the hardware.
            IControlPipe control = pipeFactory.CreateControl(path);
            m_device = new UsbIOInterface(path, control);
            m_pipeFactory = pipeFactory;
        }

        /// <summary>
        /// Gets the packet stream length in bytes.
        /// </summary>
        public long PacketStreamLength
        {
            get { return this.PacketStream.Length; }
        }

        /// <summary>
        /// Gets the sample rate of the XL device.
        /// </summary>
        public double SampleRate
        {
            get { return 5000; }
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
            // A failed acquire throws IOException so the connector can treat this path as not
            // usable and try the next one.
            if (!m_device.AcquireDevice())
            {
                throw new IOException();
            }

            // A nonzero configuration is cleared first so that the interface below is added to an
            // unconfigured device.
            if (m_device.GetConfiguration() != 0)
            {
                m_device.UnconfigureDevice();
            }

            // The interface must be added before SetConfiguration, and the command interface can
            // only open its pipes once the device is configured.
            m_device.AddInterface(0, 0, MaximumTransferSize);
            m_device.SetConfiguration(0);
            m_commandInterface = new UsbTmcInterface(m_endianMarshaler);
            m_commandInterface.Initialize(m_pipeFactory, Path);

            // The stream mode is sent before the filter setting; both go over the command
            // interface, so it must already be initialized.
            SetStream();
            SetConfigureFilter();
        }

        /// <summary>
        /// Sends a message to streaming endpoint.
        /// </summary>
        private void SetStream()
        {
            // The XL-30 sends payload 0x08 where the XL-80 sends 0x04 for the same command.
            byte[] payload = new byte[] { 0x08 };
            m_commandInterface.SendDeviceDependentCommand(XLCommandCodes.SET_STREAM, payload);
        }

        /// <summary>
        /// Sends a message to configure the streaming endpoint.
        /// </summary>
        private void SetConfigureFilter()
        {
            // The XL-30 sends payload 0x02 where the XL-80 sends 0x01 for the same command.
            byte[] payload = new byte[] { 0x02 };
            m_commandInterface.SendDeviceDependentCommand(XLCommandCodes.SET_CONFIGURE_FILTER, payload);
        }

        /// <summary>
        /// Closes the hardware.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
        public void Close()
        {
            // Teardown order is stream, then command interface, then device, so no pipe outlives
            // the device it was opened on.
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

            // The field is cleared before release, so a second Close finds nothing to release.
            UsbIOInterface device = m_device;
            m_device = null;
            if (device != null)
            {
                device.ReleaseDevice();
                device.Dispose();
            }

            // The streaming task is waited on for at most one second after its pipes are gone; any
            // fault it ends with is swallowed so that Close never throws from here.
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
            // A new stream interface is built on each call; calling this twice replaces the field
            // without disposing the earlier one.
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
            // The release number is split into high and low bytes; for example 0x0102 gives
            // version 1.2.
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
            // Version data is read once and cached; any of the three getters fills all three
            // fields.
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
            // The fields are set to empty versions first, so if the command or read below throws,
            // later calls return these instead of asking the device again.
            m_fpgaVersion = new Version();
            m_firmwareVerison = new Version();
            m_pcbVersion = new Version();

            m_commandInterface.SendDeviceDependentCommand(XLCommandCodes.GET_VERSION_INFO);

            byte[] info = new byte[8];
            m_commandInterface.ReadDeviceDependentResponse(info, 0, info.Length);
            // Only bytes 4 to 7 of the 8-byte response are used: a 16-bit firmware word, then the
            // PCB byte and the FPGA byte.
            ushort firmwareWord = BitConverter.ToUInt16(info, 4);

            // see XL-30 Ethernet Interface specification SG-07-1604 for decodation
            int major = firmwareWord & 0x00FF;
            // For example, a word of 0x2305 gives major 5, minor 3 and build 2, stored as
            // Version(2, 3, 5).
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
            // Parsed with the invariant culture, so the string must be in a culture-neutral date
            // form; a malformed string makes Parse throw FormatException.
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
            // The value is fixed here and is not read from the device.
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

            // Each XL-30 packet becomes exactly one frame, so count frames need count packets of
            // bytes.
            long num = count * XL30Packet.Length;
            byte[] myBuffer = new byte[num];
            int length = await this.PacketStream.ReadAsync(myBuffer, 0, myBuffer.Length).ConfigureAwaitWithDefault();

            // Any trailing bytes short of a whole packet are dropped, not carried over to the next
            // read.
            int numberOfPackets = length / XL30Packet.Length;
            int indexOfFrame = offset;

            for (int i = 0; i < numberOfPackets; i++)
            {
                // Each XL-30 packet goes through the XL-80 unpacker, so each frame carries the
                // packet's full position, with no increments added and no trigger data.
                XL30Packet packet = XL30Packet.Unmarshal(myBuffer, i * XL30Packet.Length);
                long position = packet.FullPosition;
                // Timestamps run on from the last read, so they count frames delivered by this
                // proxy rather than time.
                buffer[indexOfFrame] = new XLFrame
                {
                    Status = packet.LaserStatus,
                    SignalStrength = packet.SignalStrength,
                    Count = position,
                    Timestamp = m_timestamp++,
                };

                indexOfFrame++;
            }

            return numberOfPackets;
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
            // The flag is set before Close, so Dispose does the teardown at most once even if
            // Close throws.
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
            // Throws NullReferenceException until StartStreaming has created the stream interface.
            get { return this.m_usbTmcStream.Stream; }
        }

        /// <summary>
        /// Gets the address for the Bulk-In endpoint.
        /// </summary>
        private byte EP2In = 0x82;
    }
}
