/*
 * Models one connected XC sensor unit as a set of live readings fed by an IXCProxy. The
 * constructor picks a port-to-update table from the proxy's product id, seeds every reading with a
 * default, and registers a detach callback with the shared path enumerator. Initialize then polls
 * every port once, starts an asynchronous loop that waits on the proxy's notification pipe and
 * runs the update for the reported port, reads the device properties, and finally reports
 * Connected. Each update reads one port through the proxy, stores the result and raises
 * SensorUpdated. A failed wait or a detach sets the status to NotConnected, and Dispose
 * unregisters the detach callback and closes the proxy.
 */
using System;
using System.Collections.Generic;
using Meltazo.Calibration.Sensors;
using Meltazo.Calibration.Compensation;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Devices.XC
{
    public class XCDevice : IXCDevice, IDisposable
    {
        /// <summary>
        /// The enumerator keeps only one path and callback pair, so each RegisterDetachHandler call
        /// made here replaces whatever was registered before.
        /// </summary>
        private XCDevicePathEnumerator m_devicePathEnumerator;
        /// <summary>
        /// Maps each notification port to the routine that reads it and raises SensorUpdated. The
        /// same table drives the initial poll in InitializeSensors and every later notification;
        /// ports that are not keys are ignored.
        /// </summary>
        private Dictionary<XCPortNumber, System.Action> m_sensorUpdate;
        /// <summary>
        /// Replaced by ReconnectDevice; every read, every path lookup and Close go through
        /// whichever proxy is current.
        /// </summary>
        private IXCProxy m_proxy;
        /// <summary>
        /// Sensors keyed by name. The set of keys depends on the product id, and GetSensorReading
        /// falls back to default readings for names that are not keys.
        /// </summary>
        private Dictionary<string, RcuSensor> m_sensors;
        /// <summary>
        /// Cached device properties, first filled by InitializeDeviceProperties. The public getters
        /// refresh them from the proxy while the status is not NotConnected and otherwise return
        /// the last cached value.
        /// </summary>
        private string m_manufacturer;
        private string m_model;
        private string m_calibrationOrg;
        private string m_certificateNumber;
        private System.DateTime m_calibrationDate;
        private Version m_deviceRelease;
        private Version m_firmwareVersion;
        private Version m_pcbVersion;
        private Version m_fpgaVersion;
        /// <summary>
        /// Changed only through the ConnectionStatus setter, so every change raises
        /// ConnectionStatusChanged.
        /// </summary>
        private ConnectionStatus m_connectionStatus;
        private string m_serialNumber;
        private bool disposed;
        /// <summary>
        /// Holds the same GUID as XCDevicePathEnumerator.XCDriverInterfaceGuid, which is the one
        /// passed to the base enumerator and used to filter detach events.
        /// </summary>
        public static readonly Guid XCDriverInterfaceGuid = new Guid("{097b4671-4323-4179-ad6b-04d8773225d0}");
        /// <summary>
        /// The two humidity readings live outside m_sensors and are replaced as whole objects.
        /// UpdateHumidity replaces the partial pressure first because GetAirHumidity reads it.
        /// </summary>
        private SensorReading m_airHumidity;
        private SensorReading m_partialPressureOfWaterVapor;

        /// <summary>
        /// Both events start with an empty handler, so raising them needs no null check even when
        /// nobody has subscribed.
        /// </summary>
        public event EventHandler<ConnectionStatusChangedEventArgs> ConnectionStatusChanged = (s, e) => { };
        public event EventHandler<SensorUpdatedEventArgs> SensorUpdated = (s, e) => { };

        /// <summary>
        /// Rejects null arguments, builds the sensor table for the proxy's product id and registers
        /// for detach. No sensor or property reads happen here; Initialize must be called to start
        /// reading.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public XCDevice(IXCProxy proxy, XCDevicePathEnumerator devicePathEnumerator)
        {
            Guard.ArgumentNotNull(proxy, "proxy");
            Guard.ArgumentNotNull(devicePathEnumerator, "devicePathEnumerator");

            m_sensors = new Dictionary<string, RcuSensor>();
            m_proxy = proxy;
            m_devicePathEnumerator = devicePathEnumerator;

            // Any product id other than XC30 takes the six-port layout.
            if (proxy.ProductId == XCProductId.XC30)
            {
                InitializeXC30();
            }
            else
            {
                InitializeXC80();
            }

            m_devicePathEnumerator.RegisterDetachHandler(m_proxy.Path, HandleDeviceDetached);
        }

        /// <summary>
        /// Six-port layout: air temperature, air pressure, humidity and three material
        /// temperatures. Temperatures start at 20 Celsius and pressure at 101325 Pascal until the
        /// first poll.
        /// </summary>
        private void InitializeXC80()
        {
            m_sensors.Add("AirTemperature", new RcuTemperatureSensor("AirTemperature", 20, "Celsius"));
            m_sensors.Add("AirPressure", new RcuPressureSensor("AirPressure", 101325, "Pascal"));
            m_sensors.Add("MaterialTemperature1", new RcuTemperatureSensor("MaterialTemperature1", 20, "Celsius"));
            m_sensors.Add("MaterialTemperature2", new RcuTemperatureSensor("MaterialTemperature2", 20, "Celsius"));
            m_sensors.Add("MaterialTemperature3", new RcuTemperatureSensor("MaterialTemperature3", 20, "Celsius"));

            // Seeds humidity at 50 %RH and 20 Celsius and converts that pair into a partial
            // pressure, so the two humidity readings agree before the first humidity notification.
            double humidity = 50;
            double tempValue = 20;
            double partialPressure = Meltazo.Calibration.Compensation.Edlen.GetPartialPressureOfWaterVapor(humidity, tempValue);
            m_partialPressureOfWaterVapor = new SensorReading("PartialPressureOfWaterVapor", partialPressure, (int)SensorStatus.InitialisingSensor);
            m_airHumidity = new SensorReading("AirHumidity", humidity, (int)SensorStatus.InitialisingSensor, "RelativeHumidity");

            // PORT_RH maps to UpdateHumidity, which refreshes both humidity readings from a single
            // port read.
            m_sensorUpdate = new Dictionary<XCPortNumber, System.Action>();
            m_sensorUpdate.Add(XCPortNumber.PORT_AT, UpdateAirTemperature);
            m_sensorUpdate.Add(XCPortNumber.PORT_AP, UpdateAirPressure);
            m_sensorUpdate.Add(XCPortNumber.PORT_RH, UpdateHumidity);
            m_sensorUpdate.Add(XCPortNumber.PORT_MT1, UpdateMaterialTemperature1);
            m_sensorUpdate.Add(XCPortNumber.PORT_MT2, UpdateMaterialTemperature2);
            m_sensorUpdate.Add(XCPortNumber.PORT_MT3, UpdateMaterialTemperature3);
        }

        /// <summary>
        /// Three-port layout with no humidity port, so UpdateHumidity never runs and both humidity
        /// readings keep these seeds with status Unknown.
        /// </summary>
        private void InitializeXC30()
        {
            m_sensors.Add("AirTemperature", new RcuTemperatureSensor("AirTemperature", 20, "Celsius"));
            m_sensors.Add("AirPressure", new RcuPressureSensor("AirPressure", 101325, "Pascal"));
            m_sensors.Add("MaterialTemperature1", new RcuTemperatureSensor("MaterialTemperature1", 20, "Celsius"));

            double humidity = 50;
            double tempValue = 20;
            double partialPressure = Meltazo.Calibration.Compensation.Edlen.GetPartialPressureOfWaterVapor(humidity, tempValue);
            m_partialPressureOfWaterVapor = new SensorReading("PartialPressureOfWaterVapor", partialPressure, (int)SensorStatus.Unknown);
            m_airHumidity = new SensorReading("AirHumidity", humidity, (int)SensorStatus.Unknown, "RelativeHumidity");

            m_sensorUpdate = new Dictionary<XCPortNumber, System.Action>();
            m_sensorUpdate.Add(XCPortNumber.PORT_AT, UpdateAirTemperature);
            m_sensorUpdate.Add(XCPortNumber.PORT_AP, UpdateAirPressure);
            m_sensorUpdate.Add(XCPortNumber.PORT_MT1, UpdateMaterialTemperature1);
        }

        /// <summary>
        /// Swaps in a new proxy, re-registers the detach callback under the new proxy's path and
        /// runs Initialize again. The sensor table is not rebuilt, so it keeps the layout chosen
        /// from the first proxy's product id and the readings it last held.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public void ReconnectDevice(IXCProxy proxy)
        {
            Guard.ArgumentNotNull(proxy, "proxy");

            m_proxy = proxy;
            m_devicePathEnumerator.RegisterDetachHandler(m_proxy.Path, HandleDeviceDetached);
            Initialize();
        }

        /// <summary>
        /// The setter raises ConnectionStatusChanged on every assignment, even when the value is
        /// unchanged. It runs on whichever thread assigns it, including the notification
        /// continuation.
        /// </summary>
        public ConnectionStatus ConnectionStatus
        {
            get
            {
                return m_connectionStatus;
            }

            private set
            {
                m_connectionStatus = value;
                ConnectionStatusChanged(this, new ConnectionStatusChangedEventArgs(value));
            }
        }

        /// <summary>
        /// Reads from the proxy only while the cache is null or empty. After that the cached value
        /// is returned without any connection check.
        /// </summary>
        public string SerialNumber
        {
            get
            {
                if (String.IsNullOrEmpty(m_serialNumber))
                {
                    m_serialNumber = m_proxy.ReadSerialNumber();
                }

                return m_serialNumber;
            }
        }

        /// <summary>
        /// The order matters. The synchronous poll fills every sensor before the notification loop
        /// starts, and Connected is set only after the properties are read. If a read in
        /// InitializeSensors throws, the loop never starts. If InitializeDeviceProperties throws,
        /// the loop is already running but the status is not set.
        /// </summary>
        [SuppressMessage("Microsoft.Reliability", "CA2000:Dispose objects before losing scope")]
        public void Initialize()
        {
            InitializeSensors();
            AwaitSensorUpdate();
            InitializeDeviceProperties();

            ConnectionStatus = ConnectionStatus.Connected;
        }

        /// <summary>
        /// Reads every property once. The public getters repeat these reads later while the device
        /// is connected.
        /// </summary>
        private void InitializeDeviceProperties()
        {
            m_serialNumber = m_proxy.ReadSerialNumber();
            m_manufacturer = m_proxy.ReadManufacturer();
            m_model = m_proxy.ReadProduct();

            // Remove "Meltazo" from the name, so that it can be read easier
            m_model = m_model.Replace("Meltazo", "");
            // Replace removes every occurrence of the text, not just a leading one. Trim then
            // drops the spaces left around the gap.
            m_model = m_model.Trim();

            m_calibrationDate = m_proxy.ReadCalibrationDate();
            m_calibrationOrg = m_proxy.ReadCalibrationOrganization();
            m_certificateNumber = m_proxy.ReadCertificateNumber();

            m_deviceRelease = m_proxy.ReadDeviceRelease();
            m_firmwareVersion = m_proxy.ReadFirmwareVersion();
            m_pcbVersion = m_proxy.ReadPcbVersion();
            m_fpgaVersion = m_proxy.ReadFpgaVersion();
        }

        /// <summary>
        /// Runs every update routine once, in dictionary order. Each routine reads its port and
        /// raises SensorUpdated.
        /// </summary>
        private void InitializeSensors()
        {
            foreach (var st in m_sensorUpdate.Values)
                st.Invoke();
        }

        /// <summary>
        /// Each completed notification handles its port and then arms the next wait, so at most one
        /// wait is pending at a time. If a wait faults or a read throws, the loop stops and the
        /// device is reported as NotConnected.
        /// </summary>
        private void AwaitSensorUpdate()
        {
            // The continuation runs after the proxy task completes, so events raised from it
            // arrive on a thread chosen by the task scheduler, not the caller's thread.
            m_proxy.AwaitNotification().ContinueWith(task =>
            {
                try
                {
                    // task.Result rethrows a faulted or cancelled wait as an AggregateException,
                    // which the catch turns into NotConnected.
                    var portNumber = task.Result;
                    HandleSensorUpdate(portNumber);
                }
                catch (Exception)
                {
                    ConnectionStatus = ConnectionStatus.NotConnected;
                    return;
                }
                // The next wait is armed only after the handler returns, so notifications are
                // handled one at a time and in order.
                AwaitSensorUpdate();
            });
        }

        /// <summary>
        /// Ports missing from the table are skipped silently. An example is a humidity notification
        /// on the three-port layout.
        /// </summary>
        private void HandleSensorUpdate(XCPortNumber portNumber)
        {
            if (m_sensorUpdate.ContainsKey(portNumber))
                m_sensorUpdate[portNumber].Invoke();
        }

        /// <summary>
        /// Each Update routine reads and stores its port first, then raises SensorUpdated with the
        /// sensor's stored Reading. Subscribers therefore see the value after Update was applied.
        /// </summary>
        private void UpdateMaterialTemperature1()
        {
            GetMaterialTemperature1();
            SensorUpdated(this, new SensorUpdatedEventArgs(m_sensors["MaterialTemperature1"].Reading));
        }

        private void UpdateMaterialTemperature2()
        {
            GetMaterialTemperature2();
            SensorUpdated(this, new SensorUpdatedEventArgs(m_sensors["MaterialTemperature2"].Reading));
        }

        private void UpdateMaterialTemperature3()
        {
            GetMaterialTemperature3();
            SensorUpdated(this, new SensorUpdatedEventArgs(m_sensors["MaterialTemperature3"].Reading));
        }

        /// <summary>
        /// Raises two SensorUpdated events per humidity notification, partial pressure first. The
        /// order is required because GetAirHumidity derives its value and status from the freshly
        /// stored partial pressure.
        /// </summary>
        private void UpdateHumidity()
        {
            //Update Partial pressure
            m_partialPressureOfWaterVapor = GetPartialPressureOfWaterVapor();
            SensorUpdated(this, new SensorUpdatedEventArgs(m_partialPressureOfWaterVapor));

            //Update Air humidity
            m_airHumidity = GetAirHumidity();
            SensorUpdated(this, new SensorUpdatedEventArgs(m_airHumidity));
        }

        private void UpdateAirPressure()
        {
            GetAirPressure();
            SensorUpdated(this, new SensorUpdatedEventArgs(m_sensors["AirPressure"].Reading));
        }

        private void UpdateAirTemperature()
        {
            GetAirTemperature();
            SensorUpdated(this, new SensorUpdatedEventArgs(m_sensors["AirTemperature"].Reading));
        }

        /// <summary>
        /// The Get routines only read and store; the matching Update routines add the event.
        /// </summary>
        private void GetAirTemperature()
        {
            var update = m_proxy.ReadAirTemperature();
            m_sensors["AirTemperature"].Update(update);
        }

        private void GetAirPressure()
        {
            var update = m_proxy.ReadAirPressure();
            m_sensors["AirPressure"].Update(update);
        }

        private void GetMaterialTemperature1()
        {
            var update = m_proxy.ReadMaterialTemperature1();
            m_sensors["MaterialTemperature1"].Update(update);
        }

        private void GetMaterialTemperature2()
        {
            var update = m_proxy.ReadMaterialTemperature2();
            m_sensors["MaterialTemperature2"].Update(update);
        }

        private void GetMaterialTemperature3()
        {
            var update = m_proxy.ReadMaterialTemperature3();
            m_sensors["MaterialTemperature3"].Update(update);
        }

        /// <summary>
        /// Starts from the previously stored partial pressure and recomputes it only when the port
        /// status is Override. In that case the raw air temperature is converted first and then
        /// used to convert the raw humidity, and the pair becomes a partial pressure. For any other
        /// status the old value is kept but the new status is attached, so consumers must check the
        /// status.
        /// </summary>
        private SensorReading GetPartialPressureOfWaterVapor()
        {
            double pressure = m_partialPressureOfWaterVapor.ValueOf;

            var update = m_proxy.ReadLocalHumidity();
            var status = (SensorStatus)update.PortStatus;
            if (status == SensorStatus.Override)
            {
                double airTemp = SensirionHumiditySensor.CalculateAirTemperature(update.RawAirTemperature);
                pressure = Edlen.GetPartialPressureOfWaterVapor(SensirionHumiditySensor.CalculateHumidity(update.RawHumidity, airTemp), airTemp);
            }

            // Unit is Pascal. The status is the port status cast back to int.
            return new SensorReading("PartialPressureOfWaterVapor", pressure, (int)status, "Pascal");
        }

        /// <summary>
        /// Recomputes humidity only when the partial pressure is Override and the air temperature
        /// reading is also Override. Otherwise it keeps the previous humidity and takes a status
        /// instead: the partial-pressure status, or the air-temperature status when only the
        /// partial pressure is Override. For example, partial pressure Override with air
        /// temperature Unknown yields the old humidity with status Unknown.
        /// </summary>
        private SensorReading GetAirHumidity()
        {
            var status = m_partialPressureOfWaterVapor.SensorStatus;
            double humidity = m_airHumidity.ValueOf;

            //If the partial pressure is in override then get the filtered air temperature status
            if (status == SensorStatus.Override)
            {
                status = AirTemperature.SensorStatus;
            }

            if (status == SensorStatus.Override)
            {
                humidity = Edlen.GetHumidity(m_partialPressureOfWaterVapor.ValueOf, AirTemperature.ValueOf);

                // Enforce all humidity readings to be from 0% to 100%
                if (humidity > 100)
                {
                    humidity = 100;
                }
                else if (humidity < 0)
                {
                    humidity = 0;
                }
            }

            return new SensorReading("AirHumidity", humidity, (int)status, "RelativeHumidity");
        }

        /// <summary>
        /// Called from the enumerator's detach handler. It only changes the status; the proxy stays
        /// open until Dispose.
        /// </summary>
        private void HandleDeviceDetached()
        {
            ConnectionStatus = ConnectionStatus.NotConnected;
        }

        public void Dispose()
        {
            Dispose(true);
            System.GC.SuppressFinalize(this);
        }

        /// <summary>
        /// The disposed flag makes repeat calls do nothing. Unregistering passes the current proxy
        /// path, and the enumerator clears its registration only if that path matches exactly.
        /// </summary>
        protected virtual void Dispose(bool disposing)
        {
            if (!this.disposed)
            {
                this.disposed = true;

                if (disposing)
                {
                    m_devicePathEnumerator.UnregisterDetachHandler(m_proxy.Path);
                    m_proxy.Close();
                }
            }
        }

        /// <summary>
        /// Air temperature is also read by GetAirHumidity, which uses both its status and its
        /// value.
        /// </summary>
        public SensorReading AirTemperature
        {
            get
            {
                return GetSensorReading("AirTemperature");
            }
        }

        public SensorReading AirPressure
        {
            get
            {
                return GetSensorReading("AirPressure");
            }
        }

        public SensorReading AirHumidity
        {
            get
            {
                return m_airHumidity;
            }
        }

        public SensorReading PartialPressureOfWaterVapor
        {
            get
            {
                return m_partialPressureOfWaterVapor;
            }
        }

        /// <summary>
        /// Returns the stored reading when the name is a key. Otherwise it returns a default
        /// reading with status Unknown: 20 Celsius, 101325 Pascal or 50 RelativeHumidity. On the
        /// three-port layout, MaterialTemperature2 and MaterialTemperature3 therefore report the 20
        /// Celsius default. Any name outside the switch throws InvalidOperationException.
        /// </summary>
        private SensorReading GetSensorReading(string name)
        {
            if (m_sensors.ContainsKey(name))
            {
                return m_sensors[name].Reading;
            }
            else
            {
                switch (name)
                {
                    case "AirHumidity":
                        return new SensorReading(name, 50, SensorStatus.Unknown, "RelativeHumidity");
                    case "AirPressure":
                        return new SensorReading(name, 101325, SensorStatus.Unknown, "Pascal");
                    case "AirTemperature":
                        return new SensorReading(name, 20, SensorStatus.Unknown, "Celsius");
                    case "MaterialTemperature":
                        return new SensorReading(name, 20, SensorStatus.Unknown, "Celsius");
                    case "MaterialTemperature1":
                        return new SensorReading(name, 20, SensorStatus.Unknown, "Celsius");
                    case "MaterialTemperature2":
                        return new SensorReading(name, 20, SensorStatus.Unknown, "Celsius");
                    case "MaterialTemperature3":
                        return new SensorReading(name, 20, SensorStatus.Unknown, "Celsius");
                    default:
                        throw new InvalidOperationException("Sensor name is not supported");
                }
            }
        }

        /// <summary>
        /// Names that are not keys yield an empty SensorDeviceInfo instead of throwing.
        /// </summary>
        private SensorDeviceInfo GetSensorDeviceInfo(string name)
        {
            if (m_sensors.ContainsKey(name))
            {
                return m_sensors[name].DeviceInfo;
            }
            return new SensorDeviceInfo();
        }

        public SensorReading MaterialTemperature1
        {
            get
            {
                return GetSensorReading("MaterialTemperature1");
            }
        }


        public SensorReading MaterialTemperature2
        {
            get
            {
                return GetSensorReading("MaterialTemperature2");
            }
        }

        public SensorReading MaterialTemperature3
        {
            get
            {
                return GetSensorReading("MaterialTemperature3");
            }
        }

        /// <summary>
        /// Like every property getter below it, this re-reads from the proxy whenever a proxy
        /// exists and the status is anything but NotConnected, so each access may perform device
        /// I/O. Once the status is NotConnected, it returns the last cached value.
        /// </summary>
        public string Manufacturer
        {
            get
            {
                if (m_proxy != null && ConnectionStatus != ConnectionStatus.NotConnected)
                {
                    m_manufacturer = m_proxy.ReadManufacturer();
                }
                return m_manufacturer;
            }
        }

        /// <summary>
        /// Applies the same text removal and trimming as InitializeDeviceProperties.
        /// </summary>
        public string Model
        {
            get
            {
                if (m_proxy != null && ConnectionStatus != ConnectionStatus.NotConnected)
                {
                    m_model = m_proxy.ReadProduct();
                    /*Remove "Meltazo" from the name, so that it can be read easier */
                    m_model = m_model.Replace("Meltazo", "");
                    m_model = m_model.Trim();
                }
                return m_model;
            }
        }

        public Version DeviceRelease
        {
            get
            {
                if (m_proxy != null && ConnectionStatus != ConnectionStatus.NotConnected)
                {
                    m_deviceRelease = m_proxy.ReadDeviceRelease();
                }
                return m_deviceRelease;
            }
        }

        public Version FirmwareVersion
        {
            get
            {
                if (m_proxy != null && ConnectionStatus != ConnectionStatus.NotConnected)
                {
                    m_firmwareVersion = m_proxy.ReadFirmwareVersion();
                }
                return m_firmwareVersion;
            }
        }

        public Version PcbVersion
        {
            get
            {
                if (m_proxy != null && ConnectionStatus != ConnectionStatus.NotConnected)
                {
                    m_pcbVersion = m_proxy.ReadPcbVersion();
                }
                return m_pcbVersion;
            }
        }

        public Version FpgaVersion
        {
            get
            {
                if (m_proxy != null && ConnectionStatus != ConnectionStatus.NotConnected)
                {
                    m_fpgaVersion = m_proxy.ReadFpgaVersion();
                }
                return m_fpgaVersion;
            }
        }

        /// <summary>
        /// The proxy parses the date string, so a string that does not parse surfaces as an
        /// exception from this getter.
        /// </summary>
        public DateTime CalibrationDate
        {
            get
            {
                if (m_proxy != null && ConnectionStatus != ConnectionStatus.NotConnected)
                {
                    m_calibrationDate = m_proxy.ReadCalibrationDate();
                }
                return m_calibrationDate;
            }
        }

        public string CalibrationOrg
        {
            get
            {
                if (m_proxy != null && ConnectionStatus != ConnectionStatus.NotConnected)
                {
                    m_calibrationOrg = m_proxy.ReadCalibrationOrganization();
                }
                return m_calibrationOrg;
            }
        }

        public string CertificateNumber
        {
            get
            {
                if (m_proxy != null && ConnectionStatus != ConnectionStatus.NotConnected)
                {
                    m_certificateNumber = m_proxy.ReadCertificateNumber();
                }
                return m_certificateNumber;
            }

        }

        public SensorDeviceInfo AirTemperatureDeviceInfo
        {
            get
            {
                return GetSensorDeviceInfo("AirTemperature");
            }
        }

        public SensorDeviceInfo AirPressureDeviceInfo
        {
            get
            {
                return GetSensorDeviceInfo("AirPressure");
            }
        }

        /// <summary>
        /// Always an empty info object, because humidity is not a key in the sensor table.
        /// </summary>
        public SensorDeviceInfo AirHumidityDeviceInfo
        {
            get
            {
                return new SensorDeviceInfo();
            }
        }

        public SensorDeviceInfo MaterialTemperature1DeviceInfo
        {
            get
            {
                return GetSensorDeviceInfo("MaterialTemperature1");
            }
        }

        public SensorDeviceInfo MaterialTemperature2DeviceInfo
        {
            get
            {
                return GetSensorDeviceInfo("MaterialTemperature2");
            }
        }

        public SensorDeviceInfo MaterialTemperature3DeviceInfo
        {
            get
            {
                return GetSensorDeviceInfo("MaterialTemperature3");
            }
        }
    }
}
