/*
 * Wraps an XCWeatherStation for the COM adaptor and caches its latest air and material readings in
 * a dictionary keyed by short codes. The cache is seeded with default values marked Offline.
 * Device callbacks refresh it under m_syncObject and raise WeatherStationUpdated or
 * WeatherStationStatusChanged synchronously on the device's thread, while the lock is still held.
 * The Get* methods return the cached values together with a status converted to ComSensorStatus.
 * Connect and Disconnect pass through to the device and record the result in the connected flag.
 */
using System;
using System.Collections.Generic;
using Meltazo.Calibration.XLLaserSystem.Compensation;
using Meltazo.Calibration.Sensors;
using Meltazo.Calibration.Compensation;
using System.Diagnostics;

using Meltazo.Calibration.Exceptions;
using Meltazo.IO;

namespace Meltazo.Calibration.XLLaserSystem.DX10Sdk
{
    // The readings of the older generation carry a sensor status: 061's SensorReading.
    using Reading = Meltazo.Calibration.Sensors.SensorReading;
    // COM wrapper class to encapsulate the XCWeatherStation object
    public class ComXCWeatherStation: Connectable, IDisposable
    {
        #region Object, Variables private
        private XCWeatherStation m_xcWeatherStation;

        private bool disposed = false;
        private Object m_syncObject;
        /// <summary>
        /// Reported as NotResponding until the device signals a Connected status.
        /// </summary>
        private XCStatus m_xcStatus = XCStatus.NotResponding;

        /// <summary>
        /// Keys: AT air temperature, AP air pressure, RH humidity, MT1 to MT3 material sensors. The
        /// constructor creates all six, and later writes only replace values, so lookups by these
        /// keys always find an entry.
        /// </summary>
        private Dictionary<String, SensorReading> m_sensorReadingCol = new Dictionary<string, SensorReading>();
        /// <summary>
        /// Kept separately and refreshed only when a material sensor reports, so air readings never
        /// change it.
        /// </summary>
        private Reading m_averageMaterialTemperature;

        private Boolean m_isConnected = false;
        #endregion

        #region Events
        public event EventHandler<EventArgs> WeatherStationUpdated;
        public event EventHandler<WeatherStationStatusChangedEventArgs> WeatherStationStatusChanged;
        #endregion

        #region Constructor
        public ComXCWeatherStation()
        {
            m_xcWeatherStation = new XCWeatherStation();
 
            m_xcWeatherStation.SensorReadingReceived += XCWeatherStationSensorReadingReceived;
            m_xcWeatherStation.ConnectionStatusChanged += m_xcWeatherStation_ConnectionStatusChanged;

            m_syncObject = new Object();

            m_sensorReadingCol.Add("AT", new SensorReading(20.0, SensorStatus.Offline));
            m_sensorReadingCol.Add("AP", new SensorReading(101325.0, SensorStatus.Offline));
            m_sensorReadingCol.Add("RH", new SensorReading(50.0, SensorStatus.Offline));
            m_sensorReadingCol.Add("MT1", new SensorReading(20.0, SensorStatus.Offline));
            m_sensorReadingCol.Add("MT2", new SensorReading(20.0, SensorStatus.Offline));
            m_sensorReadingCol.Add("MT3", new SensorReading(20.0, SensorStatus.Offline));

            m_averageMaterialTemperature = new Reading(20.0);
        }
        #endregion

        #region Properties
        public double AirTemperature
        {
            get { return m_sensorReadingCol["AT"].ValueOf; }
        }

        public double AirPressure
        {
            get { return m_sensorReadingCol["AP"].ValueOf; }
        }

        public double AirHumidity
        {
            get { return m_sensorReadingCol["RH"].ValueOf; }
        }

        public double AverageMaterialTemperature
        {
            get { return m_averageMaterialTemperature.ValueOf; }
        }

        #endregion

        #region Internal Functions
        private void UpdateCompensatorLocals()
        {
            // Copies all six readings at once; device material indices 0, 1 and 2 go to MT1, MT2
            // and MT3.
            m_sensorReadingCol["AT"] = m_xcWeatherStation.AirTemperature;
            m_sensorReadingCol["AP"] = m_xcWeatherStation.AirPressure;
            m_sensorReadingCol["RH"] = m_xcWeatherStation.AirHumidity;
            m_sensorReadingCol["MT1"] = m_xcWeatherStation.MaterialTemperature[0];
            m_sensorReadingCol["MT2"] = m_xcWeatherStation.MaterialTemperature[1];
            m_sensorReadingCol["MT3"] = m_xcWeatherStation.MaterialTemperature[2];
        }

        /// <summary>
        /// Raise an event to handle the newly arrived weather station reading 
        /// </summary>
        void XCWeatherStationSensorReadingReceived(object sender, EnvironmentalSensorReadingReceivedEventArgs e)
        {
            lock (m_syncObject)
            {
                UpdateCompensatorLocals();

                // Only a material-sensor reading can change the average, so other sensor kinds
                // leave the cached average as it was.
                if(e.Sensor.Kind == EnvironmentalSensorKind.MaterialTemperatureSensor)
                    m_averageMaterialTemperature = m_xcWeatherStation.AverageMaterialTemperature;

                // Raised inside the lock, so subscribers, including the adaptor's compensation
                // recompute, run while the cache is held.
                OnWeatherStationUpdated();
            }
        }

        /// <summary>
        /// Raise an event to handle the newly arrived weather station status 
        /// </summary>
        void m_xcWeatherStation_ConnectionStatusChanged(object sender, ConnectionStatusChangedEventArgs e)
        {
            lock (m_syncObject)
            {
                // Any status other than Connected, such as connecting or failed, is reported as
                // NotResponding.
                if (e.ConnectionStatus != ConnectionStatus.Connected)
                {
                    m_xcStatus = XCStatus.NotResponding;
                }
                else
                {
                    m_xcStatus = XCStatus.Connected;
                    // Refreshes the cache on connect so that values read right after the status
                    // event are not the seeded defaults.
                    UpdateCompensatorLocals();
                }
                OnXC10StatusChanged(m_xcStatus);
            }
        }
        #endregion

        #region Implementing Interface
        #region Properties
        public string SerialNumber
        {
            get
            {
                Trace.WriteLine(IsConnected);
                // Returns an empty string rather than querying device info when the last Connect
                // failed or after Disconnect.
                if (!IsConnected)
                    return String.Empty;
                return m_xcWeatherStation.DeviceInfo.SerialNumber;
            }
        }

        public XCStatus XC10Status
        {
            get { lock (m_syncObject) { return m_xcStatus; } }
        }

        public string XC10Version
        {
            get { return m_xcWeatherStation.VersionInfo["Firmware"].ToString(); }
        }
        #endregion

        #region Methods

        public double GetAirTemp(out ComSensorStatus status)
        {
            status = InternalSetSensorStatus(m_sensorReadingCol["AT"].SensorStatus);
            return m_sensorReadingCol["AT"].ValueOf;
        }

        public double GetHumidity(out ComSensorStatus status)
        {
            status = InternalSetSensorStatus(m_sensorReadingCol["RH"].SensorStatus);
            return m_sensorReadingCol["RH"].ValueOf;
        }


        public double GetMatTemp(Int16 index, out ComSensorStatus status)
        {
            // Index is 1-based: 1, 2 and 3 map to MT1, MT2 and MT3. Any other value leaves the
            // list range after the decrement, and the list indexer then throws
            // ArgumentOutOfRangeException.
            List<String> materialTemperatureNames = new List<string>(3);
            materialTemperatureNames.Add("MT1");
            materialTemperatureNames.Add("MT2");
            materialTemperatureNames.Add("MT3");

            index--;

            double tempReading = m_sensorReadingCol[materialTemperatureNames[index]].ValueOf;
            SensorStatus sensorStatus = m_sensorReadingCol[materialTemperatureNames[index]].SensorStatus;
            status = InternalSetSensorStatus(sensorStatus);
            return tempReading;
        }

        public double GetPressure(out ComSensorStatus status)
        {
            status = InternalSetSensorStatus(m_sensorReadingCol["AP"].SensorStatus);
            return m_sensorReadingCol["AP"].ValueOf;
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        protected virtual void Dispose(Boolean disposing)
        {
            if (!this.disposed)
            {
                this.disposed = true;
                if (disposing)
                {
                    // Release managed resources.
                    m_xcWeatherStation.Dispose();
                }
            }
        }

        ~ComXCWeatherStation()
        {
            Dispose(false);
        }
        #endregion
        #endregion

        #region Misc Functions
        private static ComSensorStatus InternalSetSensorStatus(SensorStatus status) 
        {
            // Only NotConnected and Ok have direct equivalents; every other status, including the
            // seeded Offline, is reported as Failed.
            ComSensorStatus comStatus = ComSensorStatus.Failed;
            switch (status)
            {
                case SensorStatus.NotConnected:
                    comStatus = ComSensorStatus.NotConnected;
                    break;
                case SensorStatus.Ok:
                    comStatus = ComSensorStatus.Ok;
                    break;
            }
            return comStatus;
        }

        private void OnXC10StatusChanged(XCStatus newStatus)
        {
            if (this.WeatherStationStatusChanged != null && !this.disposed)
                this.WeatherStationStatusChanged(this, new WeatherStationStatusChangedEventArgs(newStatus));
        }

        private void OnWeatherStationUpdated()
        {
            // Subscribers receive null rather than EventArgs.Empty as the event argument.
            if (this.WeatherStationUpdated != null && !this.disposed)
                this.WeatherStationUpdated(this, null);
        }
        #endregion

        /// <summary>
        /// Reflects the result of the most recent Connect call, and is false after Disconnect.
        /// </summary>
        public override bool IsConnected
        {
            get { return m_isConnected; }
        }

        public override bool Connect(string serialNumber)
        {
            m_isConnected = m_xcWeatherStation.Connect(serialNumber);
            
            return m_isConnected;
        }

        public override void Disconnect()
        {
            // The flag is cleared after the device call, so IsConnected still reads true while the
            // disconnect is in progress.
            m_xcWeatherStation.Disconnect();
            m_isConnected = false;
            
            Power.SetThreadExecutionState(ExecutionStates.Continuous);
        }
    }
}
