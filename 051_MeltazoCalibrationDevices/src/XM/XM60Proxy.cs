namespace Meltazo.Calibration.Devices.XM
{
    using Newtonsoft.Json;
    using Meltazo.Calibration.Devices.Infrastructure;
    using Meltazo.IO;
    using IOException = Meltazo.IO.IOException;
    using Meltazo.IO.Usb;
    using System;
    using System.Collections.Generic;
    using System.Diagnostics;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.IO;
    using System.Linq;
    using System.Text;
    using System.Threading;
    using System.Threading.Tasks;

    /// <summary>
    /// Provides a programming interface to a single XM60 instrument.
    /// </summary>
    public class XM60Proxy : IXM60Proxy, IDisposable
    {
        private const int NumberOfBuffers = 25;
        private const int MaximumTransferSize = 512;
        private const int XM60ProductId = 0x2f;
        private const int XM600ProductId = 0x3a;
        private const int LaunchStreamEndpointAddress = 0x82;
        private const int ReceiverStreamEndpointAddress = 0x86;
        private const byte GetLaunchStorageVendorCommand = 0xf3;
        private const byte GetReceiverStorageVendorCommand = 0xf4;

        private UsbIOInterface m_device;
        private BasePipeFactory m_pipeFactory;
        private XMUsbTmcInterface m_commandInterface;
        private UsbTmcStreamInterface m_usbTmcLaunchStream;
        private UsbTmcStreamInterface m_usbTmcReceiverStream;
        private Task m_launchStreamTask;
        private Task m_receiverStreamTask;

        private const int MaxServoStepValue = 8191;
        private const int MinServoStepValue = -8192;

        private IEndianMarshaler m_endianMarshaler = LittleEndianMarshaler.CreateInstance();

        /// <summary>
        /// Reading this before StartLaunchStreamAsync, or after Close, dereferences a null stream
        /// interface.
        /// </summary>
        private Stream LaunchPacketStream
        {
            get
            {
                return this.m_usbTmcLaunchStream.Stream;
            }
        }

        private Stream ReceiverPacketStream { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="XM60Proxy" /> class.
        /// </summary>
        /// <param name="path">The specified device path.</param>
        /// <param name="pipeFactory">The specified pipe factory.</param>
        /// <remarks>The instrument is not usable right away. You need to call the <see cref="Initialize" /> method to do device initialization.</remarks>
        public XM60Proxy(string path, BasePipeFactory pipeFactory)
        {
            Guard.ArgumentNotNullOrEmpty(path, "path");
            Guard.ArgumentNotNull(pipeFactory, "pipeFactory");

            var pipe = pipeFactory.CreateControl(path);
            this.m_device = new UsbIOInterface(path, pipe);
            this.m_pipeFactory = pipeFactory;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="XM60Proxy" /> class.
        /// </summary>
        /// <param name="device">The specified device.</param>
        /// <param name="pipeFactory">The specified pipe factory.</param>
        /// <remarks>The instrument is not usable right away. You need to call the <see cref="Initialize" /> method to do device initialization.</remarks>
        public XM60Proxy(UsbIOInterface device, BasePipeFactory pipeFactory)
        {
            Guard.ArgumentNotNull(device, "device");
            Guard.ArgumentNotNull(pipeFactory, "pipeFactory");

            this.m_device = device;
            this.m_pipeFactory = pipeFactory;
        }

        /// <summary>
        /// Gets the sample rate.
        /// </summary>
        /// <value>The sample rate.</value>
        public double SampleRate { get { return 109.0; } }

        /// <summary>
        /// Gets the device's path.
        /// </summary>
        /// <value>The device's path.</value>
        public string Path { get { return this.m_device.DevicePathName; } }

        /// <summary>
        /// Gets the device's USB protocol.
        /// </summary>
        public int DeviceProtocol { get { return this.m_device.GetDeviceDescriptor().bDeviceProtocol; } }

        /// <summary>
        /// Initializes the XM60.
        /// </summary>
        /// <exception cref="System.IO.IOException">device could not be acquired.</exception>
        public void Initialize()
        {
            // Acquire, unconfigure, check the product ID, and only then configure. The command
            // interface is created last, so a device that is not supported gets no configuration.
            if (this.m_device.AcquireDevice() == false)
            {
                throw new IOException();
            }

            // A nonzero configuration means the device is already configured, so it is cleared
            // before interface 0 is added.
            if (this.m_device.GetConfiguration() != 0)
            {
                this.m_device.UnconfigureDevice();
            }

            // Verify which instrument we are dealing with before we continue on with any configuration.
            var descriptor = this.m_device.GetDeviceDescriptor();

            // Only the two product IDs are accepted. Any other device stops initialization before
            // any configuration is written.
            if (descriptor.IdProduct != XM60ProductId &&
                descriptor.IdProduct != XM600ProductId)
            {
                throw new NotSupportedException();
            }

            this.m_device.AddInterface(0, 0, MaximumTransferSize);
            this.m_device.SetConfiguration(0);

            this.m_commandInterface = new XMUsbTmcInterface(this.m_endianMarshaler);
            this.m_commandInterface.Initialize(this.m_pipeFactory, this.Path);
        }

        /// <summary>
        /// Closes the instrument and releases any resources associated with it.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1031:DoNotCatchGeneralExceptionTypes")]
        public virtual void Close()
        {
            // The streams and the command interface are disposed before the device is released.
            // After that, the proxy can no longer issue commands.
            if (this.m_usbTmcLaunchStream != null)
            {
                this.m_usbTmcLaunchStream.Dispose();
                this.m_usbTmcLaunchStream = null;
            }

            if (this.m_usbTmcReceiverStream != null)
            {
                this.m_usbTmcReceiverStream.Dispose();
                this.m_usbTmcReceiverStream = null;
            }

            if (this.m_commandInterface != null)
            {
                this.m_commandInterface.Dispose();
                this.m_commandInterface = null;
            }

            // The field is cleared before the release calls, so a second Close skips the device.
            var device = this.m_device;
            this.m_device = null;

            if (device != null)
            {
                device.ReleaseDevice();
                device.Dispose();
            }

            // give the streaming threads a chance to shut down.
            if (this.m_launchStreamTask != null)
            {
                try
                {
                    // Each task gets at most one second. Any exception from the wait, including
                    // cancellation, is swallowed so that Close still completes.
                    this.m_launchStreamTask.Wait(1000);
                }
                catch
                {
                }
            }

            if (this.m_receiverStreamTask != null)
            {
                try
                {
                    this.m_receiverStreamTask.Wait(1000);
                }
                catch
                {
                }
            }
        }

        /// <summary>
        /// Starts launch stream (or re-starts it if the stream is already started).
        /// </summary>
        /// <param name="token">A cancellation token.</param>
        public Task StartLaunchStreamAsync(CancellationToken token)
        {
            // Each call disposes the previous stream interface before replacing it and its task.
            if (this.m_usbTmcLaunchStream != null)
            {
                this.m_usbTmcLaunchStream.Dispose();
            }

            this.m_usbTmcLaunchStream = new UsbTmcStreamInterface(this.m_pipeFactory, this.Path, LaunchStreamEndpointAddress, MaximumTransferSize, NumberOfBuffers, this.m_endianMarshaler);
            this.m_launchStreamTask = this.m_usbTmcLaunchStream.StartStreaming(token);
            return this.m_launchStreamTask;
        }

        /// <summary>
        /// Starts receiver stream with all stream flags set.
        /// </summary>
        /// <param name="token">A cancellation token.</param>
        public Task StartReceiverStreamAsync(CancellationToken token)
        {
            return this.StartReceiverStreamingAsync(true, true, true, token);
        }

        public Task StartReceiverStreamingAsync(bool laser1Sampled, bool laser2Sampled, bool blankingPulseSampled, CancellationToken token)
        {
            if (this.m_usbTmcReceiverStream != null)
            {
                this.m_usbTmcReceiverStream.Dispose();
            }

            this.m_usbTmcReceiverStream = new UsbTmcStreamInterface(this.m_pipeFactory, this.Path, ReceiverStreamEndpointAddress, MaximumTransferSize, NumberOfBuffers, this.m_endianMarshaler);

            byte mode = ConvertReceiverMode(laser1Sampled, laser2Sampled, blankingPulseSampled);

            this.m_receiverStreamTask = this.m_usbTmcReceiverStream.StartStreaming(mode, token);

            // The stream property is set only after streaming starts, so ReadReceiverStreamAsync
            // needs this method to have run first.
            this.ReceiverPacketStream = this.m_usbTmcReceiverStream.Stream;

            return this.m_receiverStreamTask;
        }

        private static byte ConvertReceiverMode(bool laser1Sampled, bool laser2Sampled, bool blankingPulseSampled)
        {
            // Each bit is set when a source is NOT sampled, so a mode of 0 means all three are
            // sampled. For example, with only laser 2 off, the mode is 4.
            byte mode = 0;
            if (blankingPulseSampled == false)
            {
                mode |= 1;
            }

            if (laser1Sampled == false)
            {
                mode |= 2;
            }

            if (laser2Sampled == false)
            {
                mode |= 4;
            }

            return mode;
        }

        /// <summary>
        /// Reads a set of launch packets.
        /// </summary>
        /// <returns>An array of launch packets.</returns>
        public async Task<int> ReadLaunchStreamAsync(LaunchPacket[] buffer, int offset, int count)
        {
            Guard.BufferArgumentInvalid(buffer, offset, count);

            const int transferSize = 30;
            // The byte count is computed as a long so that a large count cannot overflow int
            // before the array is sized. Each launch packet is 30 bytes.
            var myCount = count * (long)transferSize;

            var myBuffer = new byte[myCount];
            // A single ReadAsync may return fewer bytes than requested, and the result does not
            // have to be a whole number of packets.
            var myReceived = await this.LaunchPacketStream.ReadAsync(myBuffer, 0, myBuffer.Length).ConfigureAwaitWithDefault();
            var received = myReceived;

            return this.ProcessLaunch(myBuffer, offset, received, buffer);
        }

        /// <summary>
        /// Processes the raw buffer of bytes into Launch packets.
        /// </summary>
        /// <param name="rawBuffer">Buffer containing raw bytes.</param>
        /// <param name="offset">Start index into the output array.</param>
        /// <param name="count">Number of bytes to process.</param>
        /// <param name="buffer">Output array of packets to marshal results into.</param>
        /// <returns></returns>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "3")]
        protected virtual int ProcessLaunch(byte[] rawBuffer, int offset, int count, LaunchPacket[] buffer)
        {
            const int transferSize = 30;
            // Integer division drops any trailing partial packet. For example, 95 bytes give 3
            // packets, and the last 5 bytes are discarded, not carried over to the next read.
            var elements = count / transferSize;
            for (var i = 0; i < elements; i++)
            {
                buffer[i + offset] = LaunchPacketDecoder.Deserialize(this.m_endianMarshaler, rawBuffer, i * transferSize);
            }

            return elements;
        }

        /// <summary>
        /// Reads a set of receiver packets.
        /// </summary>
        /// <param name="buffer">Buffer to read out into.</param>
        /// <param name="offset">Offset into buffer to begin reading at.</param>
        /// <param name="count">Maximum number of elements to read.</param>
        /// <returns>Number of elements read.</returns>
        public async Task<int> ReadReceiverStreamAsync(ReceiverPacket[] buffer, int offset, int count)
        {
            Guard.BufferArgumentInvalid(buffer, offset, count);

            const int transferCount = 26;
            // Each receiver packet is 26 bytes. A long keeps the product from overflowing int.
            var myCount = count * (long)transferCount;

            var myBuffer = new byte[myCount];
            var myReceived = await this.ReceiverPacketStream.ReadAsync(myBuffer, 0, myBuffer.Length).ConfigureAwaitWithDefault();
            var received = myReceived;

            return this.ProcessReceiver(myBuffer, offset, received, buffer);
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "3")]
        protected virtual int ProcessReceiver(byte[] rawBuffer, int offset, int count, ReceiverPacket[] buffer)
        {
            const int transferCount = 26;
            // Integer division drops a trailing partial receiver packet. For example, 60 bytes
            // give 2 packets, and 8 bytes are discarded.
            var elements = count / transferCount;
            for (var i = 0; i < elements; i++)
            {
                buffer[i + offset] = ReceiverPacketDecoder.Deserialize(this.m_endianMarshaler, rawBuffer, i * transferCount);
            }

            return elements;
        }

        /// <summary>
        /// Reads the serial number.
        /// </summary>
        /// <returns></returns>
        public string ReadReceiverSerialNumber()
        {
            return this.m_device.GetString(XMStringDescriptorIndex.ReceiverSerialNumber);
        }

        /// <summary>
        /// Reads the bluetooth address.
        /// </summary>
        /// <returns>
        /// The bluetooth address.
        /// </returns>
        public string ReadReceiverBluetoothAddress()
        {
            return this.m_device.GetString(XMStringDescriptorIndex.ReceiverAddress);
        }

        /// <summary>
        /// Reads the wavelengths.
        /// </summary>
        public IReadOnlyList<double> ReadWavelengths()
        {
            this.m_commandInterface.SendDeviceDependentCommand(XM60CommandCodes.GetWavelengths);

            var response = new byte[32];
            this.m_commandInterface.ReadDeviceDependentResponse(response, 0, 32);

            var command = this.m_endianMarshaler.ToUInt32(response, 0);
            // Each response echoes the command code in its first four bytes. A mismatch is treated
            // as invalid data before any field is parsed.
            if (command != XM60CommandCodes.GetWavelengths)
            {
                throw new System.IO.InvalidDataException("invalid command response");
            }

            // The three wavelength fields sit nine bytes apart at offsets 4, 13 and 22, one per
            // double and its checksum byte.
            var wl1 = this.InterpretBufferAsWaveLength(response, 4);

            var wl2 = this.InterpretBufferAsWaveLength(response, 13);

            var wl3 = this.InterpretBufferAsWaveLength(response, 22);

            var list = new List<double>(3) { wl1, wl2, wl3 };
            return list.AsReadOnly();
        }

        /// <summary>
        /// Clears the error register of the instrument.
        /// </summary>
        public void ClearErrors()
        {
            this.m_commandInterface.SendDeviceDependentCommand(XM60CommandCodes.SetClearErrors);
        }

        /// <summary>
        /// Synchronizes the instrument.
        /// </summary>
        public void Synchronize()
        {
            this.m_commandInterface.SendDeviceDependentCommand(XM60CommandCodes.SetSynchronize);
        }

        /// <summary>
        /// Sets the servo gain.
        /// </summary>
        /// <param name="value">The gain: max 65535, min 0.</param>
        public void SetServoLevel(int value)
        {
            if ((value < 0) || (value > UInt16.MaxValue))
            {
                throw new ArgumentOutOfRangeException("value");
            }

            // force bits 0:1 to zero.
            value &= -4;
            this.m_commandInterface.SendDeviceDependentCommand(XM60CommandCodes.SetServoLevel, this.m_endianMarshaler.GetBytes((UInt16)value));
        }

        /// <summary>
        /// Sets the servo step.
        /// </summary>
        /// <param name="value">The step: max 8191, min -8192.</param>
        [SuppressMessage("Microsoft.Globalization", "CA1305:SpecifyIFormatProvider", MessageId = "System.String.Format(System.String,System.Object)")]
        public void SetServoStep(int value)
        {
            Trace.WriteLine(String.Format("Set servo step: {0}", value));
            if ((value < MinServoStepValue) || (value > MaxServoStepValue))
            {
                throw new ArgumentOutOfRangeException("value");
            }

            // shift the step past bits 0:1.
            value <<= 2;
            // The step was already checked to lie in -8192..8191, so after the shift it lies in
            // -32768..32764 and fits an Int16 exactly. For example, 8191 becomes 32764 and -8192
            // becomes -32768, with bits 0:1 clear.
            this.m_commandInterface.SendDeviceDependentCommand(XM60CommandCodes.SetServoStep, this.m_endianMarshaler.GetBytes((Int16)value));
        }

        /// <summary>
        /// Sets the diode mode.
        /// </summary>
        /// <param name="diode">The diode selection.</param>
        /// <param name="modulation">The modulation selection.</param>
        /// <param name="disableBlankingPulse">Disable the blanking pulse.</param>
        public void SetDiodeMode(DiodeSelection diode, ModulationSelection modulation, bool disableBlankingPulse)
        {
            this.SetDiodeMode(diode, modulation, disableBlankingPulse, false, false, false);
        }

        /// <summary>
        /// Sets the diode mode.
        /// </summary>
        /// <param name="diode">The diode selection.</param>
        /// <param name="modulation">The modulation selection.</param>
        /// <param name="disableBlankingPulse">Disable the blanking pulse.</param>
        /// <param name="swapDiode">Swap the diode signals from the front diode SERVO and the side diode SERVOSIDE.</param>
        /// <param name="enableRollSimulator">Enable the roll simulator.</param>
        /// <param name="disableTracker">Disable XM60 tracking feature.</param>
        public void SetDiodeMode(DiodeSelection diode, ModulationSelection modulation, bool disableBlankingPulse, bool swapDiode, bool enableRollSimulator, bool disableTracker)
        {
            byte mode = MarshalModeSelection(diode, modulation, disableBlankingPulse, swapDiode, enableRollSimulator);

            // The tracker flag is sent in a second byte as bit 1, which is bit 9 of the 16-bit
            // mode word that ReadServoLevels decodes.
            byte disableTracking = (byte)(disableTracker ? 2 : 0);

            this.m_commandInterface.SendDeviceDependentCommand(XM60CommandCodes.SetDiodeMode, new byte[] { mode, disableTracking });
        }

        /// <summary>
        /// Reads the servo parameters.
        /// </summary>
        public DiodeServoParameters ReadServoLevels()
        {
            this.m_commandInterface.SendDeviceDependentCommand(XM60CommandCodes.GetServoLevels);

            var response = new byte[12];
            this.m_commandInterface.ReadDeviceDependentResponse(response, 0, 12);

            var command = this.m_endianMarshaler.ToUInt32(response, 0);
            if (command != XM60CommandCodes.GetServoLevels)
            {
                throw new System.IO.InvalidDataException("invalid command response");
            }

            var gain = this.m_endianMarshaler.ToUInt16(response, 4);
            var step = this.m_endianMarshaler.ToInt16(response, 6);
            var mask = this.m_endianMarshaler.ToUInt16(response, 8);

            return new DiodeServoParameters()
            {
                Level = gain,
                Step = step >> 2,
                DiodeSelection = ExtractDiodeSelectionMode(mask),
                BlankingPulseDisabled = IsBlankingPulseDisabled(mask),
                ModulationSelection = ExtractModulation(mask),
                EnableRollSimulator = IsEnableRollSimulator(mask),
                DisableTracker = IsDisableTracker(mask),
                SwapDiode = IsSwapDiode(mask)
            };
        }

        /// <summary>
        /// Sets the adc gain.
        /// </summary>
        /// <param name="gain">The gain: max=65535, min=0.</param>
        public void SetGainA(int gain)
        {
            if ((gain < 0) || (gain > UInt16.MaxValue))
            {
                throw new ArgumentOutOfRangeException("gain");
            }

            var bytes = new byte[3];
            // The leading byte picks the ADC channel: 0 for A here, 1 for B in SetGainB. The
            // 16-bit gain follows it.
            bytes[0] = 0;
            System.Buffer.BlockCopy(this.m_endianMarshaler.GetBytes((UInt16)gain), 0, bytes, 1, 2);
            this.m_commandInterface.SendDeviceDependentCommand(XM60CommandCodes.SetGain, bytes);
        }

        /// <summary>
        /// Sets the adc gain B.
        /// </summary>
        /// <param name="gain">The gain: max=65535, min=0.</param>
        public void SetGainB(int gain)
        {
            if ((gain < 0) || (gain > UInt16.MaxValue))
            {
                throw new ArgumentOutOfRangeException("gain");
            }

            var bytes = new byte[3];
            bytes[0] = 1;
            System.Buffer.BlockCopy(this.m_endianMarshaler.GetBytes((UInt16)gain), 0, bytes, 1, 2);
            this.m_commandInterface.SendDeviceDependentCommand(XM60CommandCodes.SetGain, bytes);
        }

        /// <summary>
        /// Reads the device configuration.
        /// </summary>
        /// <returns></returns>
        public XM60Configuration ReadDeviceConfiguration()
        {
            var launch = this.ReadLaunchConfiguration();
            var receiver = this.ReadReceiverConfiguration();

            // handle backwards compatibility with instruments without receiver config
            // but with a hardcoded value.
            if (receiver.WollastonRotation == 0)
            {
                receiver.WollastonRotation = -10040;
            }

            return new XM60Configuration(launch, receiver);
        }

        private ReceiverConfiguration ReadReceiverConfiguration()
        {
            var setup = new UsbIOClassOrVendorRequest()
            {
                Type = UsbIORequestType.Vendor,
                Recipient = UsbIORequestRecipient.Device,
                Request = GetReceiverStorageVendorCommand,
                Index = 0x0000
            };

            var head = new byte[3];
            this.m_device.ClassOrVendorInRequest(setup, head);
            // The 16-bit length is read at byte 1 of the 3-byte head, not byte 0, and the stored
            // block is then fetched with Index 3.
            var length = this.m_endianMarshaler.ToUInt16(head, 1);

            var rawConfiguration = new byte[length];

            setup.Index = 0x0003;
            this.m_device.ClassOrVendorInRequest(setup, rawConfiguration);
            // The last two bytes of the block hold the stored Fletcher-16 checksum. A length below
            // 2 makes these offsets negative and the calls fail.
            var calculatedChecksum = VerificationAlgorithms.Fletcher16Algorithm(rawConfiguration, 0, rawConfiguration.Length - 2);
            var storedChecksum = this.m_endianMarshaler.ToUInt16(rawConfiguration, rawConfiguration.Length - 2);
            if (calculatedChecksum != storedChecksum)
            {
                throw new System.IO.InvalidDataException("Invalid checksum");
            }

            // Only the bytes before the checksum are decoded. They are read as ASCII JSON, so any
            // byte above 127 becomes '?'.
            var json = Encoding.ASCII.GetString(rawConfiguration, 0, rawConfiguration.Length - 2);

            var settings = new JsonSerializerSettings()
            {
                StringEscapeHandling = StringEscapeHandling.EscapeHtml
            };

            return JsonConvert.DeserializeObject<ReceiverConfiguration>(json, settings);
        }

        private LaunchConfiguration ReadLaunchConfiguration()
        {
            var setup = new UsbIOClassOrVendorRequest()
            {
                Type = UsbIORequestType.Vendor,
                Recipient = UsbIORequestRecipient.Device,
                Request = GetLaunchStorageVendorCommand,
                Index = 0x0000
            };

            var head = new byte[3];
            this.m_device.ClassOrVendorInRequest(setup, head);
            // The 16-bit length is read at byte 1 of the 3-byte head, and the block is then
            // fetched with Index 3, as in ReadReceiverConfiguration.
            var length = this.m_endianMarshaler.ToUInt16(head, 1);

            var rawConfiguration = new byte[length];

            setup.Index = 0x0003;
            this.m_device.ClassOrVendorInRequest(setup, rawConfiguration);
            // The last two bytes of the block hold the stored Fletcher-16 checksum. A length below
            // 2 makes these offsets negative and the calls fail.
            var calculatedChecksum = VerificationAlgorithms.Fletcher16Algorithm(rawConfiguration, 0, rawConfiguration.Length - 2);
            var storedChecksum = this.m_endianMarshaler.ToUInt16(rawConfiguration, rawConfiguration.Length - 2);
            if (calculatedChecksum != storedChecksum)
            {
                throw new System.IO.InvalidDataException("Invalid checksum");
            }

            var json = Encoding.ASCII.GetString(rawConfiguration, 0, rawConfiguration.Length - 2);

            var settings = new JsonSerializerSettings()
            {
                StringEscapeHandling = StringEscapeHandling.EscapeHtml
            };

            return JsonConvert.DeserializeObject<LaunchConfiguration>(json, settings);
        }

        /// <summary>
        /// Reads the gains.
        /// </summary>
        /// <returns></returns>
        public XM60Gains ReadGains()
        {
            this.m_commandInterface.SendDeviceDependentCommand(XM60CommandCodes.GetGain);

            var response = new byte[8];
            this.m_commandInterface.ReadDeviceDependentResponse(response, 0, 8);

            var command = this.m_endianMarshaler.ToUInt32(response, 0);
            if (command != XM60CommandCodes.GetGain)
            {
                throw new System.IO.InvalidDataException("invalid command response");
            }

            var gainA = this.m_endianMarshaler.ToUInt16(response, 4);
            var gainB = this.m_endianMarshaler.ToUInt16(response, 6);

            return new XM60Gains()
            {
                GainA = gainA,
                GainB = gainB
            };
        }

        /// <summary>
        /// Reads the receiver features.
        /// </summary>
        /// <returns></returns>
        public ReceiverFeatures ReadReceiverFeatures()
        {
            this.m_commandInterface.SendDeviceDependentCommand(XM60CommandCodes.GetReceiverFeatures);

            var response = new byte[8];
            this.m_commandInterface.ReadDeviceDependentResponse(response, 0, 8);
            if (this.m_endianMarshaler.ToUInt32(response, 0) != XM60CommandCodes.GetReceiverFeatures)
            {
                throw new InvalidDataException("invalid command response");
            }

            var pregainFeature = ((response[4] & 0x01) == 0x01) ? ReceiverFeaturesSetting.Psd2 : ReceiverFeaturesSetting.Psd1;
            var edgeFeature = ((response[5] & 0x01) == 0x01) ? ReceiverFeaturesSetting.Psd2 : ReceiverFeaturesSetting.Psd1;

            return new ReceiverFeatures()
            {
                IPreGainSource = pregainFeature,
                EdgeSource = edgeFeature,
            };
        }

        /// <summary>
        /// Sets the receiver features.
        /// </summary>
        public void SetReceiverFeatures(ReceiverFeatures features)
        {
            if (features == null)
            {
                throw new ArgumentNullException("features");
            }

            var preGainValue = (features.IPreGainSource == ReceiverFeaturesSetting.Psd2) ? (byte)1 : (byte)0;
            var edgeValue = (features.EdgeSource == ReceiverFeaturesSetting.Psd2) ? (byte)1 : (byte)0;

            this.m_commandInterface.SendDeviceDependentCommand(XM60CommandCodes.SetReceiverFeatures, new byte[] { preGainValue, edgeValue });
        }

        public void PowerOffReceiver()
        {
            this.m_commandInterface.SendDeviceDependentCommand(XM60CommandCodes.SetReceiverPowerState, new byte[2] { 0, 0 });
        }

        public void PowerOnReceiver()
        {
            this.m_commandInterface.SendDeviceDependentCommand(XM60CommandCodes.SetReceiverPowerState, new byte[2] { 1, 0 });
        }

        /// <summary>
        /// Resets the event counters.
        /// </summary>
        public void ResetCounters()
        {
            this.m_commandInterface.SendDeviceDependentCommand(XM60CommandCodes.SetResetPosition);
        }

        /// <summary>
        /// Reads the last error.
        /// </summary>
        /// <returns></returns>
        public XM60ErrorInfo ReadLastError()
        {
            var info = new XM60ErrorInfo();

            this.m_commandInterface.SendDeviceDependentCommand(XM60CommandCodes.GetLastError);

            var response = new byte[12];
            this.m_commandInterface.ReadDeviceDependentResponse(response, 0, 12);

            var command = this.m_endianMarshaler.ToUInt32(response, 0);
            if (command != XM60CommandCodes.GetLastError)
            {
                throw new System.IO.InvalidDataException("invalid command response");
            }

            info.InterferometerErrors = this.m_endianMarshaler.ToUInt16(response, 4);
            info.SafetyStatus = this.m_endianMarshaler.ToUInt16(response, 6);
            info.ComparatorBits = this.m_endianMarshaler.ToUInt16(response, 8);

            return info;
        }

        public InterferometerFilterConfiguration ReadFilterConfiguration()
        {
            this.m_commandInterface.SendDeviceDependentCommand(XM60CommandCodes.GetConfigureFilter);

            var response = new byte[8];
            this.m_commandInterface.ReadDeviceDependentResponse(response, 0, 8);

            var command = this.m_endianMarshaler.ToUInt32(response, 0);
            if (command != XM60CommandCodes.GetConfigureFilter)
            {
                throw new InvalidDataException("invalid command response");
            }

            var value = this.m_endianMarshaler.ToUInt16(response, 4);

            return new InterferometerFilterConfiguration()
            {
                DecimationFactor = InterferometerFilterConfigurationHelpers.ExtractDecimationFactor(value),
                ExponentialFilterTap = InterferometerFilterConfigurationHelpers.ExtractExponentialFilterTap(value),
            };
        }

        public void SetFilterConfiguration(DecimationFactor factor, ExponentialFilterTap tap)
        {
            var bits = InterferometerFilterConfigurationHelpers.ConvertFilterConfiguration(factor, tap);

            // The 16-bit filter bits fill the first two bytes, and the upper two bytes stay zero.
            var bytes = new byte[4];
            System.Buffer.BlockCopy(this.m_endianMarshaler.GetBytes((UInt16)bits), 0, bytes, 0, 2);
            this.m_commandInterface.SendDeviceDependentCommand(XM60CommandCodes.SetConfigureFilter, bytes);
        }

        public void EnableTriggerOut()
        {
            byte enabled = 1;
            this.m_commandInterface.SendDeviceDependentCommand(XM60CommandCodes.SetLaunchTriggerCommand, new byte[] { enabled, 0, 0, 0 });
        }

        public void DisableTriggerOut()
        {
            byte disabled = 0;
            this.m_commandInterface.SendDeviceDependentCommand(XM60CommandCodes.SetLaunchTriggerCommand, new byte[] { disabled, 0, 0, 0 });
        }

        /// <summary>
        /// Reads the manufacturer.
        /// </summary>
        /// <returns></returns>
        public string ReadManufacturer()
        {
            return this.m_device.GetManufacturer();
        }

        /// <summary>
        /// Reads the product.
        /// </summary>
        /// <returns></returns>
        public string ReadProduct()
        {
            return this.m_device.GetProduct();
        }

        /// <summary>
        /// Reads the serial number.
        /// </summary>
        /// <returns></returns>
        public string ReadSerialNumber()
        {
            return this.m_device.GetSerialNumber();
        }

        /// <summary>
        /// Reads the calibration date.
        /// </summary>
        /// <returns></returns>
        public DateTime ReadCalibrationDate()
        {
            // The stored string is parsed with the invariant culture, so the result does not
            // depend on the machine's locale. A string that cannot be parsed throws
            // FormatException.
            return DateTime.Parse(this.m_device.GetString(XMStringDescriptorIndex.CalibrationDate), CultureInfo.InvariantCulture);
        }

        /// <summary>
        /// Reads the calibration organization.
        /// </summary>
        /// <returns></returns>
        public string ReadCalibrationOrganization()
        {
            return this.m_device.GetString(XMStringDescriptorIndex.CalibrationOrganization);
        }

        /// <summary>
        /// Reads the certificate number.
        /// </summary>
        /// <returns></returns>
        public string ReadCertificateNumber()
        {
            return this.m_device.GetString(XMStringDescriptorIndex.CertificateNumber);
        }

        /// <summary>
        /// Reads the device release.
        /// </summary>
        /// <returns></returns>
        public Version ReadDeviceRelease()
        {
            var release = this.m_device.GetDeviceDescriptor().DeviceReleaseNumber;
            // The low byte becomes the minor part and the high byte the major part. For example,
            // 0x0203 gives version 2.3.
            var patch = release & 0xff;
            var build = (release & 0xff00) >> 8;
            return new Version(build, patch);
        }

        /// <summary>
        /// Reads the version information dictionary.
        /// </summary>
        /// <returns></returns>
        public VersionInfoDictionary ReadVersionInfo()
        {
            this.m_commandInterface.SendDeviceDependentCommand(XM60CommandCodes.GetVersion);

            var versions = new VersionInfoDictionary();
            var response = new byte[16];
            this.m_commandInterface.ReadDeviceDependentResponse(response, 0, 16);

            if (this.m_endianMarshaler.ToUInt32(response, 0) != XM60CommandCodes.GetVersion)
            {
                throw new System.IO.InvalidDataException("Unexpected response from XM60");
            }

            versions["Firmware"] = this.InterpretBufferAsFirmwareVersion(response, 4);
            // Each version is read from its bytes with the higher byte as major. Bytes 11 and 15
            // are not read.
            versions["ProcessorFpga"] = new Version(response[7], response[6]);
            versions["Pcb"] = new Version(response[10], 0);
            versions["Fpga"] = new Version(response[9], response[8]);
            versions["DiodePcb"] = new Version(response[14], 0);
            versions["DiodeFpga"] = new Version(response[13], response[12]);

            return versions;
        }

        /// <summary>
        /// Reads the version information dictionary.
        /// </summary>
        /// <returns></returns>
        public VersionInfoDictionary ReadReceiverVersionInfo()
        {
            this.m_commandInterface.SendDeviceDependentCommand(XM60CommandCodes.GetReceiverVersion);

            var versions = new VersionInfoDictionary();
            var response = new byte[8];
            this.m_commandInterface.ReadDeviceDependentResponse(response, 0, 8);

            if (this.m_endianMarshaler.ToUInt32(response, 0) != XM60CommandCodes.GetReceiverVersion)
            {
                throw new System.IO.InvalidDataException("Unexpected response from XM60");
            }

            versions["Pcb"] = new Version(response[4], 0);
            versions["Firmware"] = new Version(response[5], 0);

            return versions;
        }

        /// <summary>
        /// Reads elapsed time.
        /// </summary>
        /// <returns></returns>
        public TimeSpan ReadElapsedTime()
        {
            var record = this.ReadElapsedTimeRecord();

            return record.ElapsedTime;
        }

        /// <summary>
        /// Reads the event count.
        /// </summary>
        /// <returns></returns>
        public int ReadEventCount()
        {
            var record = this.ReadElapsedTimeRecord();

            return record.EventCount;
        }

        private ElapsedTimeRecord ReadElapsedTimeRecord()
        {
            this.m_commandInterface.SendDeviceDependentCommand(XM60CommandCodes.GetUsageCommand);

            var response = new byte[16];
            this.m_commandInterface.ReadDeviceDependentResponse(response, 0, 16);

            if (this.m_endianMarshaler.ToUInt32(response, 0) != XM60CommandCodes.GetUsageCommand)
            {
                throw new System.IO.InvalidDataException("invalid command response");
            }

            return new ElapsedTimeRecord(response, this.m_endianMarshaler);
        }

        private Version InterpretBufferAsFirmwareVersion(byte[] response, int offset)
        {
            // The value splits into 4 bits for major, 4 for minor and 8 for patch. For example,
            // 0x1203 gives 1.2.3.
            var value = this.m_endianMarshaler.ToUInt16(response, offset);
            var patch = value & 0xff;
            var minor = (value & 0x0f00) >> 8;
            var major = (value & 0xf000) >> 12;

            return new Version(major, minor, patch);
        }

        private double InterpretBufferAsWaveLength(byte[] response, int offset)
        {
            // The check uses >= and not >, so the nine-byte field must end strictly before the end
            // of the buffer. The last offset of 22 ends at 31 in the 32-byte response and still
            // passes.
            if ((offset + 9) >= response.Length)
            {
                throw new ArgumentOutOfRangeException("offset", "longer than wavelength response buffer");
            }

            // The nine bytes at the offset are an 8-byte double plus one checksum byte, and they
            // are valid only when their byte sum wraps to zero modulo 256.
            if (false == VerifyChecksum(response, offset, 9))
            {
                throw new System.IO.InvalidDataException("invalid wavelength checksum");
            }

            return this.m_endianMarshaler.ToDouble(response, offset);
        }

        private static bool VerifyChecksum(byte[] response, int offset, int count)
        {
            byte checksum = 0;
            for (var i = offset; i < offset + count; i++)
            {
                checksum += response[i];
            }

            return (checksum == 0);
        }

        /// <summary>
        /// Determines whether [is blanking pulse disabled] [the specified configuration].
        /// </summary>
        /// <param name="config">The configuration.</param>
        /// <returns>
        ///   <c>true</c> if [is blanking pulse disabled] [the specified configuration]; otherwise, <c>false</c>.
        /// </returns>
        private static bool IsBlankingPulseDisabled(UInt16 config)
        {
            // CFT-30366 A - Blanking pulse control, bit 0:0
            return (config & 0x01) == 0x01;
        }

        /// <summary>
        /// Determines whether [is swap diode] [the specified configuration].
        /// </summary>
        /// <param name="config">The configuration.</param>
        /// <returns>
        ///   <c>true</c> if [is swap diode] [the specified configuration]; otherwise, <c>false</c>.
        /// </returns>
        private static bool IsSwapDiode(UInt16 config)
        {
            // CFT-30366 E - Diode swap, bit 5:5
            return (config & 0x20) != 0;
        }

        /// <summary>
        /// Determines whether [is disable tracker] [the specified configuration].
        /// </summary>
        /// <param name="config">The configuration.</param>
        /// <returns>
        ///   <c>true</c> if [is disable tracker] [the specified configuration]; otherwise, <c>false</c>.
        /// </returns>
        private static bool IsDisableTracker(UInt16 config)
        {
            // CFT-30366 J - Tracking disable control, bit 9:9
            return (config & 0x200) != 0;
        }

        /// <summary>
        /// Determines whether [is enable roll simulator] [the specified configuration].
        /// </summary>
        /// <param name="config">The configuration.</param>
        /// <returns>
        ///   <c>true</c> if [is enable roll simulator] [the specified configuration]; otherwise, <c>false</c>.
        /// </returns>
        private static bool IsEnableRollSimulator(UInt16 config)
        {
            // CFT-30366 F - Roll simulator, bit 6:6
            return (config & 0x40) != 0;
        }

        /// <summary>
        /// Extracts the modulation.
        /// </summary>
        /// <param name="config">The configuration.</param>
        /// <returns></returns>
        private static ModulationSelection ExtractModulation(UInt16 config)
        {
            // CFT-30366 D - Modulation, bit 3:4
            if ((config & 0x08) == 0)
            {
                return ModulationSelection.Off;
            }
            else
            {
                return ((config & 0x10) == 0) ? ModulationSelection.Diode1 : ModulationSelection.Diode2;
            }
        }

        /// <summary>
        /// Extracts the diode selection.
        /// </summary>
        /// <param name="config">The configuration.</param>
        /// <returns></returns>
        private static DiodeSelection ExtractDiodeSelectionMode(UInt16 config)
        {
            // CFT-30366 C - Diode Select, bit 1:2
            if ((config & 0x06) == 0x06)
            {
                return DiodeSelection.Off;
            }
            else if ((config & 0x04) == 0x04)
            {
                return DiodeSelection.Diode2;
            }
            else if ((config & 0x02) == 0x02)
            {
                return DiodeSelection.Diode1;
            }

            return DiodeSelection.Normal;
        }

        private static byte MarshalDiodeSelection(DiodeSelection value, byte buffer)
        {
            // CFT-30366 C - Diode Select, bit 1:2
            buffer &= 0xf9;

            switch (value)
            {
                case DiodeSelection.Off:
                    buffer |= 0x06;
                    break;

                case DiodeSelection.Diode1:
                    buffer |= 0x02;
                    break;

                case DiodeSelection.Diode2:
                    buffer |= 0x04;
                    break;

                default: // normal
                    break;
            }

            return buffer;
        }

        private static byte MarshalModulationSelection(ModulationSelection value, byte buffer)
        {
            // CFT-30366 D - Modulation, bit 3:4
            buffer &= 0xe7;

            switch (value)
            {
                case ModulationSelection.Diode1:
                    buffer |= 0x08;
                    break;

                case ModulationSelection.Diode2:
                    buffer |= 0x18;
                    break;

                default: // off
                    break;
            }

            return buffer;
        }

        private static byte MarshalDisableBlankingPulse(bool value, byte buffer)
        {
            // CFT-30366 A - Blanking pulse control, bit 0:0
            buffer &= 0xfe;

            if (value)
            {
                buffer |= 0x01;
            }

            return buffer;
        }

        private static byte MarshalSwapDiode(bool value, byte buffer)
        {
            // CFT-30366 E - Diode swap, bit 5:5
            buffer &= 0xdf;

            if (value)
            {
                buffer |= 0x20;
            }

            return buffer;
        }

        private static byte MarshalEnableRollSimulator(bool value, byte buffer)
        {
            // CFT-30366 F - Roll simulator, bit 6:6
            buffer &= 0xbf;

            if (value)
            {
                buffer |= 0x40;
            }

            return buffer;
        }

        /// <summary>
        /// Converts the specified arguments into the 8 bit value that should be sent.
        /// </summary>
        /// <param name="value">The diode selection.</param>
        /// <param name="modulation">The modulation selection.</param>
        /// <param name="disableBlankingPulse">if set to <c>true</c> [disable blanking pulse].</param>
        /// <param name="swapDiode">if set to <c>true</c> [swap diode].</param>
        /// <param name="enableRollSimulator">if set to <c>true</c> [enable roll simulator].</param>
        /// <returns>a byte that should be sent.</returns>
        private static byte MarshalModeSelection(DiodeSelection value, ModulationSelection modulation, bool disableBlankingPulse, bool swapDiode, bool enableRollSimulator)
        {
            // Each marshal step clears only its own bits before setting them, so the order does
            // not matter. For example, Diode2 with Diode1 modulation and the blanking pulse
            // disabled gives 0x04|0x08|0x01 = 0x0D.
            byte buffer = MarshalDiodeSelection(value, 0x00);
            buffer = MarshalModulationSelection(modulation, buffer);
            buffer = MarshalDisableBlankingPulse(disableBlankingPulse, buffer);
            buffer = MarshalSwapDiode(swapDiode, buffer);
            return MarshalEnableRollSimulator(enableRollSimulator, buffer);
        }

        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(bool disposing)
        {
            // The flag is set before Close runs, so Close runs at most once through Dispose, even
            // if it throws.
            if (!this.disposed)
            {
                // If disposing equals true, dispose all managed
                // and unmanaged resources.
                this.disposed = true;
                if (disposing)
                {
                    this.Close();
                }
            }
        }

        private bool disposed = false;
        private class ElapsedTimeRecord
        {
            private TimeSpan m_elapsedTime;
            private short m_eventCount;

            public TimeSpan ElapsedTime { get { return this.m_elapsedTime; } }

            public short EventCount { get { return this.m_eventCount; } }

            public ElapsedTimeRecord(byte[] buffer, IEndianMarshaler marshaler)
            {
                // The count is divided by 4 as an integer before it becomes a double, so the
                // elapsed time has whole-second resolution. For example, a count of 4003 gives
                // 1000 seconds, not 1000.75.
                double dsp = marshaler.ToInt32(buffer, 8) / 4;
                this.m_elapsedTime = TimeSpan.FromSeconds(dsp);
                // The event count is a signed 16-bit value at byte 12, so a raw value above 32767
                // reads back as negative.
                this.m_eventCount = marshaler.ToInt16(buffer, 12);
            }
        }
    }
}
