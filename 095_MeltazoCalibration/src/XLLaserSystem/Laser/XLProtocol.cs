using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Threading;
using Meltazo.Calibration;
using Meltazo.Calibration.XLLaserSystem.Properties;
using Meltazo.IO.Usb;

namespace Meltazo.Calibration.XLLaserSystem.Laser
{
    /// <summary>
    ///     Encapsulates communication with the XL laser system.
    /// </summary>
    /// <remarks>
    ///     All supported communication is via the XL protocol. The underlying
    ///     communication protocol is not aware of the XL protocol.
    /// 
    ///     There are some XL protocol structures that are also managed here, but 
    ///     at this stage, the majority remain as raw buffers.
    /// </remarks>
    internal sealed class XLProtocol
    {
        // This protocol implements all layered communication via USBTMC messages.

        private const short IdMeltazoVendor = 0x0837;
        private const int IdXL30Product = 27;

        private Guid m_guid;
        private int m_productId;

        private UsbTmcDevice m_device;
        private UsbTmcStreamInterface m_usbTmcInterface;

        private IAsyncResult m_asyncResult;
        private ConnectionStatus m_connectionStatus;
        private readonly object m_syncObject;

        public XLProtocol(Guid guid, int productId)
        {
            // The GUID and product id must agree: the XL30 GUID goes only with product 27, and
            // product 27 only with that GUID. A product id of -1 is allowed with other GUIDs and
            // means any product except the XL30 (see Connect).
            if (guid == XLProductCodes.XL30Guid && productId != IdXL30Product)
                throw new ArgumentException();
            if (guid != XLProductCodes.XL30Guid && productId == IdXL30Product)
                throw new ArgumentException();

            m_syncObject = new object();
            m_guid = guid;
            m_productId = productId;
        }

        public event EventHandler<EventArgs> DeviceConnectionStatusChanged;

        /// <summary>
        /// Event handler that is called before a device is attached. 
        /// </summary>
        public event EventHandler<EventArgs> AttachingDevice;

        /// <summary>
        /// Event handler that is fired before a device is detached.
        /// </summary>
        public event EventHandler<EventArgs> DetachingDevice;

        private void OnConnectionStatusChanged()
        {
            EventHandler<EventArgs> handler = DeviceConnectionStatusChanged;
            if (handler != null)
            {
                handler(this, EventArgs.Empty);
            }
        }

        private void OnAttachingDevice()
        {
            EventHandler<EventArgs> handler = AttachingDevice;
            if (handler != null)
            {
                handler(this, EventArgs.Empty);
            }
        }

        private void OnDetachingDevice()
        {
            EventHandler<EventArgs> handler = DetachingDevice;
            if (handler != null)
            {
                handler(this, EventArgs.Empty);
            }
        }

        /// <summary>
        /// Raised by the device when it reappears. It rebuilds the stream interface under the lock
        /// so no command uses the old one. The status event is raised after the lock is released.
        /// </summary>
        private void Attached(object sender, EventArgs e)
        {
            lock (m_syncObject)
            {
                if (m_device != null)
                {
                    m_usbTmcInterface = new UsbTmcStreamInterface(m_device);
                    OnAttachingDevice();
                    m_connectionStatus = ConnectionStatus.Opening;
                }
            }
            OnConnectionStatusChanged();
        }

        /// <summary>
        /// Handlers are told before the interface is disposed, so they can stop using it first.
        /// </summary>
        private void Detached(object sender, EventArgs e)
        {
            lock (m_syncObject)
            {
                if (m_device != null)
                {
                    OnDetachingDevice();
                    m_usbTmcInterface.Dispose();
                    m_usbTmcInterface = null;
                    m_connectionStatus = ConnectionStatus.Waiting;
                }
            }
            OnConnectionStatusChanged();
        }

        /// <summary>
        /// Gets the device interface GUID.
        /// </summary>
        /// <returns>Device interface GUID.</returns>
        public Guid Guid
        { get { return m_guid; } }

        /// <summary>
        /// Gets the product id, identifier, of the device.
        /// </summary>
        /// <returns>Product id.</returns>
        public int IdProduct
        { get { return m_productId; } }

        /// <summary>
        /// Gets the current connection status.
        /// </summary>
        public ConnectionStatus ConnectionStatus
        { get { return m_connectionStatus; } }

        /// <summary>
        /// Attempts to connect to a device.
        /// </summary>
        /// <param name="resourceName">Resource name for the device.</param>
        /// <returns>True if successful, otherwise false.</returns>
        public bool Connect(string resourceName)
        {
            // Must have a disconnected status
            if (m_device != null)
            {
                throw new InvalidOperationException();
            }

            // Connect and hook events
            UsbTmcConnector connector = UsbTmcConnectorFactory.GetConnector(m_guid);
            m_device = connector.Connect(resourceName);
            if (m_device == null)
            {
                return false;
            }

            // Remove any existing configuration
            int config = m_device.GetConfiguration();
            // Any existing configuration is dropped so that the interface added below goes into a
            // fresh configuration.
            if (config != 0)
            {
                m_device.UnconfigureDevice();
            }

            // Get the descriptor and validate the product id
            UsbDeviceDescriptor descriptor = m_device.GetDeviceDescriptor();

            // Check the product here (rather than in the connector) because
            // only now do we know the details.
            if (m_productId == -1)
            {
                if(descriptor.IdProduct == IdXL30Product)
                {
                    connector.Disconnect(m_device);
                    m_device = null;
                    throw new NotSupportedException();
                }
            }
            else if (descriptor.IdProduct != m_productId)
            {
                connector.Disconnect(m_device);
                m_device = null;
                throw new NotSupportedException();
            }

            // Rebuild the interface and operate in a streaming configuration
            m_device.AddInterface(0, 0, 4096);
            m_device.SetConfiguration(0);
            m_usbTmcInterface = new UsbTmcStreamInterface(m_device);
            m_connectionStatus = ConnectionStatus.Opening;
            // Attach/detach events are hooked only once the device is fully configured and the
            // stream interface exists.
            m_device.Attached += Attached;
            m_device.Detached += Detached;
            OnConnectionStatusChanged();

            // Device connected
            return true;
        }

        /// <summary>
        /// Disconnect from the device.
        /// </summary>
        public void Disconnect()
        {
            // Abort any existing stream
            if (m_usbTmcInterface != null)
            {
                m_usbTmcInterface.Dispose();
                m_usbTmcInterface = null;
            }
            m_asyncResult = null;

            // Disconnect the device
            lock (m_syncObject)
            {
                if (m_device != null)
                {
                    UsbTmcConnector connector = UsbTmcConnectorFactory.GetConnector(m_guid);
                    connector.Disconnect(m_device);
                    m_device = null;
                    m_connectionStatus = ConnectionStatus.Offline;
                }
            }
            OnConnectionStatusChanged();
        }

        /// <summary>
        /// Commences a multi-block data transfer from the instrument.
        /// </summary>
        public WaitHandle StartStreaming()
        {
            if (m_usbTmcInterface == null)
            {
                throw new InvalidOperationException();
            }
            if (m_asyncResult != null)
            {
                throw new InvalidOperationException();
            }
            // m_asyncResult marks an active stream. Only one stream may run at a time, and
            // SetStream is refused while it is set.
            m_asyncResult = m_usbTmcInterface.BeginDevDepMsgStreaming(null, null);
            if (m_asyncResult != null)
            {
                return m_asyncResult.AsyncWaitHandle;
            }
            return null;
        }

        /// <summary>
        /// Halts the multi-block data transfer from the instrument
        /// </summary>
        public void StopStreaming()
        {
            if (m_usbTmcInterface == null)
            {
                throw new InvalidOperationException();
            }
            if (m_asyncResult == null)
            {
                throw new InvalidOperationException();
            }
            // The field is cleared before EndDevDepMsgStreaming, so a new stream can be started
            // even if the end call throws.
            IAsyncResult asyncResult = m_asyncResult;
            m_asyncResult = null;
            m_usbTmcInterface.EndDevDepMsgStreaming(asyncResult);
        }

        /// <summary>
        /// Gets the receive stream. Available if a connection has been made.
        /// </summary>
        public Stream ReceiveStream
        {
            get { return m_usbTmcInterface != null ? m_usbTmcInterface.ReceiveStream : null; }
        }

        /// <summary>
        /// Gets the number of errors that have been detected on the current stream.
        /// </summary>
        public int StreamErrors
        {
            get { return m_usbTmcInterface != null ? m_usbTmcInterface.DetectedErrors : 0; }
        }

        /// <summary>
        /// Restarts the communications in the event of an error.
        /// </summary>
        public void RestartCommunications()
        {
            if (m_usbTmcInterface != null)
            {
                lock (m_syncObject)
                {
                    if (m_device != null)
                    {
                        // We must call DetachingDevice and AttachingDevice within a lock to avoid any communication with the device
                        // while we are trying to restart to communications.
                        OnDetachingDevice();

                        // The device is unconfigured before the old interface is disposed, then
                        // reconfigured before the new interface is built.
                        m_device.UnconfigureDevice();
                        m_usbTmcInterface.Dispose();

                        // Rebuild the interface and operate in a streaming configuration
                        m_device.SetConfiguration(0);
                        m_usbTmcInterface = new UsbTmcStreamInterface(m_device);

                        OnAttachingDevice();
                    }
                }
            }
        }

        /// <summary>
        /// Gets an enumerator for the devices attached to this machine.
        /// </summary>
        /// <returns>Device enumerator.</returns>
        public IEnumerable<IDeviceInfoProvider> GetAttachedDevices()
        {
            UsbTmcDeviceCollection deviceCollection = new UsbTmcDeviceCollection(m_guid);
            foreach (UsbTmcDevice device in deviceCollection)
            {
                UsbDeviceDescriptor descriptor = device.GetDeviceDescriptor();
                if (descriptor.IdVendor == IdMeltazoVendor && (m_productId == -1 || descriptor.IdProduct == m_productId))
                {
                    yield return CreateDeviceInfoProvider(device);
                }
            }
        }

        /// <summary>
        /// Clear the errors.
        /// </summary>
        /// <remarks>
        ///     Attempting to measure whilst there are errors active will produce error 
        ///     readings otherwise.
        /// </remarks>
        public void ClearErrors()
        {
            if (m_usbTmcInterface == null)
            {
                throw new InvalidOperationException();
            }

            // Send clear errors
            byte[] request = new byte[4];
            // BitConverter uses the host byte order, so on x86/x64 hosts the command word is sent
            // little-endian.
            Buffer.BlockCopy(BitConverter.GetBytes((uint)XLCommandCodes.SET_CLEAR_ERRORS), 0, request, 0, 4);
            m_usbTmcInterface.SendDevDepMsg(request, 0, request.Length);
        }

        /// <summary>
        /// Reset position
        /// </summary>
        /// <remarks>
        ///     Resetting position presets position in relation to the current
        ///     optical phase of the measurement.
        /// </remarks>
        public void ResetPosition()
        {
            if (m_usbTmcInterface == null)
            {
                throw new InvalidOperationException();
            }

            // Send reset position
            byte[] request = new byte[4];
            Buffer.BlockCopy(BitConverter.GetBytes((uint)XLCommandCodes.SET_RESET_POSITION), 0, request, 0, 4);
            m_usbTmcInterface.SendDevDepMsg(request, 0, request.Length);
        }

        /// <summary>
        /// Cancel preheat
        /// </summary>
        /// <remarks>
        ///     Cancels the preheat.
        /// </remarks>
        public void CancelPreheat()
        {
            if (m_usbTmcInterface == null)
            {
                throw new InvalidOperationException();
            }

            // Send cancelling message preheat function
            byte[] request = new byte[4];
            Buffer.BlockCopy(BitConverter.GetBytes((uint)XLCommandCodes.SET_CANCEL_PREHEAT), 0, request, 0, 4);
            m_usbTmcInterface.SendDevDepMsg(request, 0, request.Length);
        }

        /// <summary>
        /// Get the wavelength of light in the vacuum.
        /// </summary>
        /// <returns>Vacuum wavelength</returns>
        public double ObtainWavelength()
        {
            if (m_usbTmcInterface == null)
            {
                throw new InvalidOperationException();
            }

            // Make request for wavelength of light path in vacuum
            // 4bytes command, 8 bytes double precision floating point, 1 byte crc
            XLCommandCodes code = XLCommandCodes.GET_VACUUM_WAVELENGTH;
            byte[] command = BitConverter.GetBytes((uint)code);
            m_usbTmcInterface.SendDevDepMsg(command, 0, command.Length);

            // Read the response and verify its contents
            byte[] buffer = new byte[4 + 8 + 1];
            int response = m_usbTmcInterface.RecvDevDepMsg(buffer, 0, buffer.Length);
            // A 12-byte reply (command plus double, with no check byte) is accepted. The check
            // byte is verified only when all 13 bytes arrive.
            if (response < buffer.Length - 1)
            {
                throw new InvalidDataException(Resources.InvalidData_IncorrectMsgLen);
            }

            XLCommandCodes responseCode = (XLCommandCodes)BitConverter.ToUInt32(buffer, 0);
            if (responseCode != XLCommandCodes.GET_VACUUM_WAVELENGTH)
            {
                throw new InvalidDataException();
            }

            if (response == buffer.Length)
            {
                byte crc = buffer[response - 1];
                // The LRC covers only the 8 data bytes at offset 4. The command word is excluded.
                if (CalculateLRC(buffer, 4, response - 5) != crc)
                {
                    throw new InvalidDataException();
                }
            }

            double wavelength = BitConverter.ToDouble(buffer, 4);
            return wavelength;
        }

        /// <summary>
        /// Get the elapsed laser on time
        /// </summary>
        /// <returns>Total time laser has been on</returns>
        public TimeSpan GetElapsedTime()
        {
            return ReadElapsedTimeRecord().ElapsedTime;
        }

        /// <summary>
        /// Gets the event count.
        /// </summary>
        /// <returns>Events detected</returns>
        public int GetEventCount()
        {
            return ReadElapsedTimeRecord().EventCount;
        }

        /// <summary>
        /// Calculate the longitudinal redundancy check
        /// </summary>
        /// <param name="buffer">Data</param>
        /// <param name="offset">Start location</param>
        /// <param name="length">Length of data</param>
        /// <returns>LRC</returns>
        private static byte CalculateLRC(byte[] buffer, int offset, int length)
        {
            // Byte arithmetic wraps modulo 256. The returned two's complement makes the data bytes
            // plus the LRC sum to zero modulo 256. For example, data 0x10 and 0x20 sum to 0x30, so
            // the LRC is 0xD0.
            byte sum = 0;
            for (int i = offset; i < offset + length; i++)
            {
                sum += buffer[i];
            }
            return (byte)-sum;
        }

        private ElapsedTimeRecord ReadElapsedTimeRecord()
        {
            if (m_usbTmcInterface == null)
            {
                throw new InvalidOperationException();
            }

            // 4bytes command, 8 bytes on-time/4.0, 2 bytes uint16 event counter
            XLCommandCodes code = XLCommandCodes.GET_USAGE;
            byte[] command = BitConverter.GetBytes((uint)code);
            m_usbTmcInterface.SendDevDepMsg(command, 0, command.Length);

            // Read the response and verify its contents
            byte[] buffer = new byte[4 + 8 + 2];
            int response = m_usbTmcInterface.RecvDevDepMsg(buffer, 0, buffer.Length);
            return new ElapsedTimeRecord(buffer, response);
        }

        public void ReadVersionInfo(VersionInfoDictionary versionInfo)
        {
            // Unlike the other requests, this returns silently when not connected and leaves the
            // dictionary unchanged.
            if (m_usbTmcInterface == null)
            {
                return;
            }

            // 4bytes command, 4 bytes data
            XLCommandCodes code = XLCommandCodes.GET_VERSION_INFO;
            byte[] command = BitConverter.GetBytes((uint)code);
            m_usbTmcInterface.SendDevDepMsg(command, 0, command.Length);

            // Read the response and verify its contents
            byte[] buffer = new byte[4 + 4];
            int response = m_usbTmcInterface.RecvDevDepMsg(buffer, 0, buffer.Length);
            if (response != buffer.Length)
            {
                throw new InvalidDataException(Resources.InvalidData_IncorrectMsgLen);
            }

            // Verify the data we got
            XLCommandCodes responseCode = (XLCommandCodes)BitConverter.ToUInt32(buffer, 0);
            if (responseCode != code)
            {
                throw new InvalidDataException();
            }

            // Discover the versions of various code in this system
            ushort firmwareNumber = BitConverter.ToUInt16(buffer, 4);
            int firmwareBuild = firmwareNumber & 0xFF;
            int firmwareMinor = (firmwareNumber & 0x0F00) >> 8;
            int firmwareMajor = (firmwareNumber & 0xF000) >> 12;
            versionInfo["Firmware"] = new Version(firmwareMajor, firmwareMinor, firmwareBuild);
            // Bytes 6 and 7 carry only the PCB and FPGA major numbers, so minor is always 0.
            versionInfo["Pcb"] = new Version(buffer[6], 0);
            versionInfo["Fpga"] = new Version(buffer[7], 0);
        }


        public void SetStream(XLStreamKind kind, bool slowSampleRate)
        {
            if (m_usbTmcInterface == null)
            {
                throw new InvalidOperationException();
            }
            if (m_asyncResult != null)
            {
                throw new InvalidOperationException();
            }

            XLCommandCodes code = XLCommandCodes.SET_STREAM;
            // Kind occupies bits 3-2, so only values 0-3 fit. For example, kind 2 with the slow
            // rate gives (2 << 2) | 16 = 0x18.
            int preambleBits = ((int)kind) << 2; // Bits 3 and 2 - output kind
            preambleBits = slowSampleRate ? (preambleBits | 16) : preambleBits; // Bit 4 - slow sample rate

            // 4-byte command; 1-byte preamble
            byte[] buffer = new byte[5];
            Buffer.BlockCopy(BitConverter.GetBytes((uint)code), 0, buffer, 0, 4);
            buffer[4] = (byte)preambleBits;
            m_usbTmcInterface.SendDevDepMsg(buffer, 0, buffer.Length);
        }

        public void SetConfigureFilter(XLFilterOption filter)
        {
            if (m_usbTmcInterface == null)
            {
                throw new InvalidOperationException();
            }

            byte[] buffer = new byte[5];
            XLCommandCodes code = XLCommandCodes.SET_CONFIGURE_FILTER;
            Buffer.BlockCopy(BitConverter.GetBytes((uint)code), 0, buffer, 0, 4);
            buffer[4] = (byte)filter;

            m_usbTmcInterface.SendDevDepMsg(buffer, 0, buffer.Length);
        }

        public IDeviceInfoProvider GetDeviceInfoProvider()
        {
            // m_device is null after Disconnect, so this is only meaningful while connected.
            return CreateDeviceInfoProvider(m_device);
        }

        private static IDeviceInfoProvider CreateDeviceInfoProvider(UsbTmcDevice device)
        {
            string manufacturer = device.GetManufacturerDescription();
            string product = device.GetProductDescription();
            string serialNumber = device.GetSerialNumber();
            DeviceInfo deviceInfo = new DeviceInfo(manufacturer, product, serialNumber);
            DeviceInfoProvider deviceInfoProvider = new DeviceInfoProvider(deviceInfo);

            const ushort BuildMask = 0x00FF;
            const ushort MinorMask = 0xFF00;
            UsbDeviceDescriptor descriptor = device.GetDeviceDescriptor();
            ushort deviceRelease = descriptor.DeviceReleaseNumber;

            // The high byte of the release number becomes minor and the low byte becomes build.
            // For example, 0x0102 gives 1.2.
            Version version = new Version((deviceRelease & MinorMask) >> 8, deviceRelease & BuildMask);
            deviceInfoProvider.VersionInfo.Add("DeviceRelease", version);

            // String descriptor 3 is reserved for serial number
            // Calibration date
            // Calibration organization name
            // Certificate number
            try
            {
                XLStringDescriptorIndex index = XLStringDescriptorIndex.CalibrationDate;
                string date = device.GetString((int)index);
                DateTime calibrationDate = DateTime.Parse(date, CultureInfo.InvariantCulture);

                index = XLStringDescriptorIndex.CalibrationOrganisation;
                string calibrationOrganisation = device.GetString((int)index);

                index = XLStringDescriptorIndex.CertificateNumber;
                string certificateNumber = device.GetString((int)index);

                CalibrationInfo calInfo = new CalibrationInfo(calibrationDate, calibrationOrganisation, certificateNumber);
                deviceInfoProvider.CalibrationInfo = calInfo;
            }
            catch (FormatException)
            {
            }

            return deviceInfoProvider;
        }

        /// <summary>
        /// Commands that are sent to the instrument.
        /// </summary>
        /// <remarks>
        /// The GET_* and SET_* relate to the command itself, while the commands like
        /// RESET_POSITION, CLEAR_ERRORS and CANCEL_PREHEAT are one-way commands and
        /// as such takes no parameters and has no response.
        /// </remarks>
        private enum XLCommandCodes : uint
        {
            /// <summary>
            /// The SET_ codes are the GET_ command number with the top bit (0x80000000) set.
            /// </summary>
            GET_USAGE = 0x00000001,
            GET_VACUUM_WAVELENGTH = 0x00000002,
            GET_VERSION_INFO = 0x00000003,

            GET_STREAM = 0x00000008u,
            GET_CONFIGURE_FILTER = 0x00000009,
            GET_RANGE = 0x0000000A,

            SET_STREAM = 0x80000008u,
            SET_CONFIGURE_FILTER = 0x80000009u,
            SET_RANGE = 0x8000000Au,
            SET_RESET_POSITION = 0x80000010,
            SET_CLEAR_ERRORS = 0x80000011,
            SET_CANCEL_PREHEAT = 0x80000012,
        }

        /// <summary>
        /// String descriptor indices holding the device calibration information.
        /// </summary>
        private enum XLStringDescriptorIndex
        {
            CalibrationDate = 4,
            CalibrationOrganisation = 5,
            CertificateNumber = 6
        }

        /// <summary>
        /// Elapsed time record
        /// </summary>
        private class ElapsedTimeRecord
        {
            /// <summary>
            /// 4-byte command + 8 bytes + 2-byte event counter = 14.
            /// </summary>
            private const int ExpectedResponseLength = 14;

            private TimeSpan m_elapsedTime;
            private Int16 m_eventCount;

            public TimeSpan ElapsedTime
            { get { return m_elapsedTime; } }

            public Int16 EventCount
            { get { return m_eventCount; } }

            public ElapsedTimeRecord(byte[] buffer, int size)
            {
                // The reply must be exactly 14 bytes. A short read is rejected even if the buffer
                // itself is large enough.
                if (size != ExpectedResponseLength)
                {
                    throw new ArgumentException(Resources.Argument_UnexpectedBufferLength, "size");
                }
                if (buffer.Length < ExpectedResponseLength)
                {
                    throw new ArgumentException(Resources.Argument_UnexpectedBufferLength, "buffer");
                }

                XLCommandCodes bufferCode = (XLCommandCodes)BitConverter.ToUInt32(buffer, 0);
                if (bufferCode != XLCommandCodes.GET_USAGE)
                {
                    throw new InvalidDataException();
                }

                const Int32 resolution = 4;
                // The usage counter is an Int32 at offset 8, counted in ticks of 1/resolution
                // seconds.
                Int32 cumulativeTickSeconds = BitConverter.ToInt32(buffer, 8);
                double cumulativeSeconds = cumulativeTickSeconds / resolution;
                m_elapsedTime = TimeSpan.FromSeconds(cumulativeSeconds);
                // The event count is a signed 16-bit value at offset 12.
                m_eventCount = BitConverter.ToInt16(buffer, 12);
            }
        }
    }
}
