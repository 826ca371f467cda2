using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Globalization;
using System.Text;
using Meltazo.Calibration.Compensation;
using Meltazo.Calibration.Sensors;
using Meltazo.IO.Usb;

namespace Meltazo.Calibration.XLLaserSystem.Compensation
{
    // The readings of this older generation carry a sensor status: 061's SensorReading.
    using Reading = Meltazo.Calibration.Sensors.SensorReading;
    /// <summary>
    /// Weather station reached over USB TMC. Before Connect it exposes a default sensor set (AT,
    /// AP, MT1, RH) so the properties can be read while disconnected; Connect rebuilds the set from
    /// the attached product.
    /// </summary>
    public class XCWeatherStation : WeatherStation, IDeviceInfoProvider
    {
        public XCWeatherStation()
        {
            m_xcSensors =
                new Dictionary<String, EnvironmentalSensor>(6);
            m_readOnlyXCSensors = new ReadOnlySensorCollection(m_xcSensors);
            m_status = ConnectionStatus.Disconnected;
            // Starts at 20.0 and not valid, so the average reads as unavailable until a material
            // temperature arrives.
            m_averageMaterialTemperature = new Reading(20.0, SensorStatus.NotAvailable);

            var airTemperatureSensor = new RcuAirTemperatureSensor(XCSensorPort.AT.ToString());
            m_xcSensors.Add(XCSensorPort.AT.ToString(), airTemperatureSensor);
            m_xcSensors.Add(XCSensorPort.AP.ToString(), new RcuAirPressureSensor(XCSensorPort.AP.ToString()));
            m_xcSensors.Add(XCSensorPort.MT1.ToString(), new RcuMaterialTemperatureSensor(XCSensorPort.MT1.ToString()));
            // The humidity sensor takes the air temperature sensor instance, so AT must be created
            // before RH and both must live in the same dictionary.
            m_xcSensors.Add(XCSensorPort.RH.ToString(), new XCHumiditySensor(XCSensorPort.RH.ToString(), airTemperatureSensor));
        }

        public override bool Connect()
        {
            // A null resource name lets the connector pick any attached device.
            return Connect(null);
        }

        public override void Disconnect()
        {
            // The protocol handler is disposed before the device is released, because it works on
            // that device.
            if (m_protocol != null)
            {
                m_protocol.Dispose();
                m_protocol = null;
            }

            if (m_device != null)
            {
                UsbTmcConnector connector = UsbTmcConnectorFactory.GetConnector(XCGuid);
                connector.Disconnect(m_device);
                m_device = null;
            }

            m_status = ConnectionStatus.Disconnected;

            // Raised on every call, even when nothing was connected.
            OnConnectionStatusChanged();
        }

        public override ConnectionStatus ConnectionStatus
        {
            get { return m_status; }
        }

        /// <summary>
        /// The current reading from the air temperature sensor.
        /// </summary>
        /// <remarks>
        /// The air temperature should be measured around the same position as the laser beam.
        /// </remarks>
        public override Reading AirTemperature
        {
            get
            {
                var airTempReading = GetReading(XCSensorPort.AT.ToString());
                return airTempReading;
            }
        }
        
        /// <summary>
        /// The current reading from the air pressure sensor.
        /// </summary>
        /// <remarks>
        /// Based on a typical Meltazo XL system, a good place to position
        /// the air pressure sensor is on the x axis base near the zero reference blocks.
        ///        
        /// Pressure is compensated using: X_Compensated = X_Uncompensated * (Reference Pressure / Measured Pressure).
        /// </remarks>
        public override Reading AirPressure
        {
            get
            {
                var airPressure = GetReading(XCSensorPort.AP.ToString());
                return airPressure;
            }
        }

        /// <summary>
        /// The current reading from the humidity sensor.
        /// </summary>
        /// <remarks>
        /// The humidity sensor should be positioned near the laser beam.
        ///        
        /// Humidity is compensated using: X_Compensated = X_Uncompensated * Refractive Index
        /// </remarks>
        public override Reading AirHumidity
        {
            get
            {
                // Sensors[...] is not guarded here: when RH is absent after Connect (non-XC80
                // products), this lookup fails or returns null, so treat humidity as XC80-only.
                var humiditySensor = (Sensors[XCSensorPort.RH.ToString()]) as XCHumiditySensor;
                if (humiditySensor == null)
                {
                    throw new InvalidOperationException();
                }

                return humiditySensor.RelativeHumidity;
            }
        }

        /// <summary>
        /// The current reading from the humidity sensor. The partial pressure of water vapor,
        /// in hPa.
        /// </summary>
        public override Reading PartialPressureOfWaterVapor
        {
            get 
            {
                var humiditySensor = (Sensors[XCSensorPort.RH.ToString()]) as XCHumiditySensor;
                if (humiditySensor == null)
                {
                    throw new InvalidOperationException();
                }

                return humiditySensor.PartialPressureOfWaterVapor; 
            }
        }
        
        /// <summary>
        /// Gets read-only list of sensor material temeprature readings.
        /// </summary>        
        public override IList<Reading> MaterialTemperature
        {

            get
            {
                // Capacity 3 matches the most material sensors any product adds (MT1 to MT3).
                var sensorReadings = new List<Reading>(3);
                foreach (EnvironmentalSensor sensor in Sensors)
                {
                    if (sensor.Kind != EnvironmentalSensorKind.MaterialTemperatureSensor)
                    {
                        continue;
                    }

                    // Invalid readings are included as they stand; only the average filters on
                    // validity.
                    Reading reading = sensor.LatestReading;
                    sensorReadings.Add(reading);
                }
                
                return new ReadOnlyCollection<Reading>(sensorReadings);
            }
        }

        /// <summary>
        /// Gets the average of the valid material temperature readings.
        /// </summary>        
        public override Reading AverageMaterialTemperature
        {
            get { return m_averageMaterialTemperature; }
        }

        public override bool SupportsMaterialTemperature
        {
            get
            {
                return true;
            }
        }

        /// <summary>
        /// Returns the requested reading.
        /// </summary>
        private Reading GetReading(String id)
        {
            var sensor = Sensors[id];
            if (sensor == null)
            {
                throw new InvalidOperationException();
            }

            Reading reading = sensor.LatestReading;
            return reading;
        }

        /// <summary>
        /// The sensors included in this collection are unmodifiable - no sensors can be added or removed.
        /// </summary>
        /// <remarks>
        /// This collection should contain only sensors that were already configured when the instrument was
        /// attached. This collection is read only - sensors cannot be added or removed.
        /// </remarks>
        public ReadOnlySensorCollection Sensors
        {
            get { return m_readOnlyXCSensors; }
        }

        /// <summary>
        /// Connects to an XC weather station and tries to initialise it.
        /// </summary>
        /// <remarks>
        /// It is not necessary to specify the device with this method. If more than one device
        /// is attached the behaviour is undefined - the method may connect to any of the attached
        /// devices.
        /// </remarks>
        public bool Connect(String resourceName)
        {
            // A second Connect while a device is held is a no-op that reports success.
            if (m_device != null)
            {
                return true;
            }

            UsbTmcConnector connector = UsbTmcConnectorFactory.GetConnector(XCGuid);
            m_device = connector.Connect(resourceName);
            if (m_device == null)
            {
                return false;
            }

            // A nonzero configuration means the device is already configured, so it is
            // unconfigured first; the interface and configuration are then set from scratch.
            int currentConfigValue = m_device.GetConfiguration();
            if (currentConfigValue != 0)
            {
                m_device.UnconfigureDevice();
            }

            m_devInfo = CreateDeviceInfoProvider(m_device);

            UsbDeviceDescriptor deviceDescriptor = m_device.GetDeviceDescriptor();
            // The product id decides which sensors are built below, so it must be read before the
            // sensor set is rebuilt.
            m_idProduct = deviceDescriptor.IdProduct;

            m_device.AddInterface(0, 0, 64);
            m_device.SetConfiguration(0);

            m_protocol = new XCProtocolHandler(m_device);

            m_device.Attached += Attached;
            m_device.Detached += Detached;

            m_protocol.ReadVersionInfo(m_devInfo.VersionInfo);
            // Rebuilding replaces the constructor's sensor objects, so callers holding old sensor
            // references stop seeing updates.
            m_xcSensors.Clear();

            // AT is added first because the RH sensor needs this same instance.
            var airTemperatureSensor = new RcuAirTemperatureSensor(XCSensorPort.AT.ToString());
            m_xcSensors.Add(XCSensorPort.AT.ToString(), airTemperatureSensor);
            m_xcSensors.Add(XCSensorPort.AP.ToString(), new RcuAirPressureSensor(XCSensorPort.AP.ToString()));
            m_xcSensors.Add(XCSensorPort.MT1.ToString(), new RcuMaterialTemperatureSensor(XCSensorPort.MT1.ToString()));
            
            // Only the XC80 gets MT2, MT3 and humidity; other products keep just AT, AP and MT1.
            if (m_idProduct == idXC80Product)
            {
                m_xcSensors.Add(XCSensorPort.MT2.ToString(), new RcuMaterialTemperatureSensor(XCSensorPort.MT2.ToString()));
                m_xcSensors.Add(XCSensorPort.MT3.ToString(), new RcuMaterialTemperatureSensor(XCSensorPort.MT3.ToString()));
                m_xcSensors.Add(XCSensorPort.RH.ToString(), new XCHumiditySensor(XCSensorPort.RH.ToString(), airTemperatureSensor));
            }

            foreach (KeyValuePair<String, EnvironmentalSensor> sensorKeyValue in m_xcSensors)
            {
                // Dictionary keys are XCSensorPort names, so parsing them back always gives a
                // defined port.
                XCSensorPort port = (XCSensorPort)Enum.Parse(typeof(XCSensorPort), sensorKeyValue.Key, true);
                EnvironmentalSensor sensor = sensorKeyValue.Value;
                sensor.UpdateSensor(new XCSensorUpdateCommand(port, m_protocol));
            }

            // Runs after all sensors are polled so the average uses the fresh material readings.
            UpdateAverageMaterialTemperature();

            // Connect still returns true when the device reports an error; callers must check
            // ConnectionStatus to see it is unconfigured.
            if (GetLastErrorCode() != XCErrorCode.None)
            {
                m_status = ConnectionStatus.DetectedButUnconfigured;
            }
            else
            {
                m_status = ConnectionStatus.Connected;
            }

            OnConnectionStatusChanged();

            // Handlers are hooked only after the first poll and the status event, so no push
            // update runs on a half-built sensor set.
            m_protocol.XCSensorUpdated += new EventHandler<XCSensorUpdatedEventArgs>(OnXCSensorUpdated);
            m_protocol.XCFailed += new EventHandler<XCFailedEventArgs>(OnXCFailed);
            return true;
        }

        private void Attached(object sender, System.EventArgs e)
        {
            // Re-attach makes a new handler on the same device and keeps the existing sensor
            // objects.
            m_protocol = new XCProtocolHandler(m_device);

            foreach (KeyValuePair<String, EnvironmentalSensor> sensorKeyValue in m_xcSensors)
            {
                XCSensorPort port = (XCSensorPort)Enum.Parse(typeof(XCSensorPort), sensorKeyValue.Key, true);
                EnvironmentalSensor sensor = sensorKeyValue.Value;
                sensor.UpdateSensor(new XCSensorUpdateCommand(port, m_protocol));
            }

            UpdateAverageMaterialTemperature();

            if (GetLastErrorCode() != XCErrorCode.None)
            {
                m_status = ConnectionStatus.DetectedButUnconfigured;
            }
            else
            {
                m_status = ConnectionStatus.Connected;
            }

            OnConnectionStatusChanged();

            // Each attach hooks the events on the new handler; the old one was disposed in
            // Detached.
            m_protocol.XCSensorUpdated += new EventHandler<XCSensorUpdatedEventArgs>(OnXCSensorUpdated);
            m_protocol.XCFailed += new EventHandler<XCFailedEventArgs>(OnXCFailed);
        }

        private void Detached(object sender, System.EventArgs e)
        {
            m_protocol.Dispose();
            m_protocol = null;

            // Sensors keep their last values but are marked unavailable rather than cleared.
            foreach (EnvironmentalSensor sensor in m_xcSensors.Values)
            {
                sensor.MakeSensorUnavailable();
            }

            UpdateAverageMaterialTemperature();

            m_status = ConnectionStatus.Detached;
            OnConnectionStatusChanged();
        }

        /// <summary>
        /// Enumerates the Meltazo XC broadcast devices attached to the system and returns an equivalent
        /// number of <see cref="IDeviceInfoProvider"/> instances
        /// </summary>
        /// <returns>An enumerator that enumerates <see cref="IDeviceInfoProvider"/> - an interface that provides
        /// some basic information about the Meltazo device.</returns>
        public static IEnumerable<IDeviceInfoProvider> GetAttachedDevices()
        {
            UsbTmcDeviceCollection devices = new UsbTmcDeviceCollection(XCGuid);
            foreach (UsbTmcDevice device in devices)
            {
                IDeviceInfoProvider devInfo = CreateDeviceInfoProvider(device);
                yield return devInfo;
            }
        }

        private static IDeviceInfoProvider CreateDeviceInfoProvider(UsbTmcDevice device)
        {
            String manufacturer = device.GetManufacturerDescription();
            String productName = device.GetProductDescription();
            String serialNumber = device.GetSerialNumber();
            DeviceInfo deviceInfo = new DeviceInfo(manufacturer, productName, serialNumber);

            DeviceInfoProvider devInfo = new DeviceInfoProvider(deviceInfo);

            /* Extract the firmware revision from the Device version */
            UInt16 deviceRelease = device.GetDeviceDescriptor().DeviceReleaseNumber;
            // The USB release number holds major in the high byte and minor in the low byte, e.g.
            // 0x0102 gives version 1.2.
            int minor = deviceRelease & 0xFF;
            int major = (deviceRelease & 0xFF00) >> 8;
            devInfo.VersionInfo.Add("DeviceRelease", new Version(major, minor));

            /* Try to obtain the calibration information */
            try
            {
                String calibrationDateStr = device.GetString((byte)XCStringDescriptorIndex.CalibrationDate);
                DateTime calibrationDate = DateTime.Parse(calibrationDateStr, CultureInfo.InvariantCulture);
                String calibrationOrganisation = device.GetString((byte)XCStringDescriptorIndex.CalibrationOrganisation);
                String certificateNumber = device.GetString((byte)XCStringDescriptorIndex.CertificateNumber);
                CalibrationInfo calibrationInfo = new CalibrationInfo(calibrationDate, calibrationOrganisation,
                    certificateNumber);
                devInfo.CalibrationInfo = calibrationInfo;
            }
            catch (FormatException)
            {
                /* Ignore any date parsing exception - this just means there
                 * are no valid calibration details */
            }

            return devInfo;
        }

        private XCErrorCode GetLastErrorCode()
        {
            // Vendor request 180 returns two bytes; only the second holds the error code.
            byte[] buffer = new byte[2];
            UsbIOClassOrVendorRequest request = new UsbIOClassOrVendorRequest()
            {
                Recipient = UsbIORequestRecipient.Device,
                Request = (byte)180,
                Type = UsbIORequestType.Vendor
            };
            m_device.ClassOrVendorInRequest(request, buffer);
            return (XCErrorCode)buffer[1];
        }

        /// <summary>
        /// Called when we wish to update one of the sensor values.
        /// </summary>
        private void OnXCSensorUpdated(object sender, XCSensorUpdatedEventArgs e)
        {
            XCSensorPort port = e.Port;
            // The port in the event must name a sensor present in the set, or the lookup throws.
            var sensor = m_xcSensors[port.ToString()];
            sensor.UpdateSensor(new XCSensorUpdateCommand(port, m_protocol));

            // The average is only recalculated when a material temperature changes.
            if (sensor.Kind == EnvironmentalSensorKind.MaterialTemperatureSensor)
            {
                UpdateAverageMaterialTemperature();
            }

            // Subscribers get the sensor after its reading and the average have been updated.
            OnSensorReadingReceived(sensor);
        }

        private void OnXCFailed(object sender, XCFailedEventArgs e)
        {
            // A device failure keeps the handle and protocol; only the status changes.
            m_status = ConnectionStatus.DetectedButUnconfigured;
            OnConnectionStatusChanged();
        }

        private void UpdateAverageMaterialTemperature()
        {
            double totalTemperature = 0;
            int numberOfTemperatureReadings = 0;

            foreach (EnvironmentalSensor sensor in Sensors)
            {
                if (sensor.Kind != EnvironmentalSensorKind.MaterialTemperatureSensor)
                {
                    continue;
                }

                Reading reading = sensor.LatestReading;
                // Invalid readings are skipped, e.g. 20.1 valid, 20.5 valid and MT3 invalid give
                // 20.3.
                if (reading.Valid)
                {
                    totalTemperature += reading.ValueOf;
                    numberOfTemperatureReadings++;
                }
            }

            if (numberOfTemperatureReadings != 0)
            {
                Double averageTemperature = totalTemperature / (double)numberOfTemperatureReadings;
                m_averageMaterialTemperature = new Reading(averageTemperature);
            }
            else
            {
                /* No temperatures were available. Clear out the last reading value, the sensor status will indicate if its valid */
                m_averageMaterialTemperature = new Reading(m_averageMaterialTemperature.ValueOf, SensorStatus.NotAvailable);
            }
        }

        /// <summary>
        /// Both of these need a live protocol handler, so they throw while disconnected or
        /// detached.
        /// </summary>
        public TimeSpan GetElapsedTime()
        {
            if (m_protocol == null)
            {
                throw new InvalidOperationException();
            }

            var record = m_protocol.ReadElapsedTimeRecord();
            return record.ElapsedTime;
        }

        public int GetEventCount()
        {
            if (m_protocol == null)
            {
                throw new InvalidOperationException();
            }

            var record = m_protocol.ReadElapsedTimeRecord();
            return record.EventCount;
        }

        public DeviceInfo DeviceInfo
        {
            get
            {
                // Device info exists only after a successful Connect, so these members throw
                // before that.
                if (m_devInfo == null)
                {
                    throw new InvalidOperationException();
                }

                return m_devInfo.DeviceInfo;
            }
        }

        public VersionInfoDictionary VersionInfo
        {
            get
            {
                if (m_devInfo == null)
                {
                    throw new InvalidOperationException();
                }

                return m_devInfo.VersionInfo;
            }
        }

        public bool HasCalibrationDetails
        {
            get
            {
                if (m_devInfo == null)
                {
                    throw new InvalidOperationException();
                }

                return m_devInfo.HasCalibrationDetails;
            }
        }

        public CalibrationInfo CalibrationInfo
        {
            get
            {
                if (m_devInfo == null)
                {
                    throw new InvalidOperationException();
                }

                return m_devInfo.CalibrationInfo;
            }
        }

        private enum XCStringDescriptorIndex
        {
            CalibrationDate = 4,
            CalibrationOrganisation = 5,
            CertificateNumber = 6
        }

        /// <summary>
        /// The GUID that represents a Meltazo XC Broadcast.
        /// </summary>
        private static readonly Guid XCGuid = new
            Guid("{097b4671-4323-4179-ad6b-04d8773225d0}");

        /// <summary>
        /// The product id of the XC80.
        /// </summary>
        private static short idXC80Product = 20;

        private Dictionary<String, EnvironmentalSensor> m_xcSensors;
        private ReadOnlySensorCollection m_readOnlyXCSensors;

        private ConnectionStatus m_status;
        private UsbTmcDevice m_device;
        private XCProtocolHandler m_protocol;
        private Reading m_averageMaterialTemperature;

        private UInt16 m_idProduct;

        /* Info about the physical device */
        private IDeviceInfoProvider m_devInfo;
    }
}
