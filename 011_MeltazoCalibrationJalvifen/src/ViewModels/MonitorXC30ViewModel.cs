/*
 * Shows the live readings and calibration state of the current XC device from an injected device
 * service, converting each raw value to the user's locale units. When the service's current device
 * changes, or is already connected at construction, InitialiseConnection builds the three
 * readings, rates their calibration, subscribes to the device's events and records the serial
 * number; handlers are first taken off the previous device. Each sensor update from the device
 * rebuilds the matching reading and re-rates its calibration, and a disconnect marks every reading
 * NotAvailable. Aggregator events for locale or notification changes refresh readings and statuses
 * only after a device has been attached, and compensation updates only raise change notices for
 * the two properties read from the compensation policy service.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using Microsoft.Practices.Prism.PubSubEvents;
using Meltazo.Calibration.Devices.XC;
using Meltazo.Calibration.Jalvifen.Infrastructure;
using Meltazo.Calibration.Jalvifen.Models;
using Meltazo.Calibration.Jalvifen.Properties;
using Meltazo.Calibration.Jalvifen.Services;
using Meltazo.Calibration.Sensors;
using Meltazo.Calibration.UnitService.Interface;
using CalibrationStatus = Meltazo.Calibration.Jalvifen.Models.CalibrationStatus;

namespace Meltazo.Calibration.Jalvifen.ViewModels
{
    public class MonitorXC30ViewModel : ViewModelBase
    {
        #region Private Fields

        private string m_serialNumber = string.Empty;
        /// <summary>
        /// The device being tracked: null until the first InitialiseConnection, which sets it from
        /// the service's Current even when that device is not connected.
        /// </summary>
        private IXCDevice m_device;
        private readonly IDeviceService<IXCDevice> m_weatherStationService;
        private readonly IUnitService m_unitService;
        private readonly CompensationPolicyService m_compensationPolicyService;
        private readonly IEventAggregator m_eventAggregator;
        /// <summary>
        /// True from construction until InitialiseConnection first sees a Connected device; while
        /// true the three reading fields below are still null, so the locale handler does not
        /// rebuild them.
        /// </summary>
        private bool m_hasNeverBeenAttached;
        /// <summary>
        /// Units the raw device values are expressed in: temperatures are wrapped in m_celsius and
        /// pressure in m_pascal before ToLocale converts them for display.
        /// </summary>
        private IUnit m_celsius;
        private IUnit m_pascal;
        private ConnectionStatus m_connectionStatus;
        private CalibrationStatus m_atSensorCalibrationStatus;
        private CalibrationStatus m_mt1SensorCalibrationStatus;
        private CalibrationStatus m_deviceCalibrationStatus;
        /// <summary>
        /// Null until a connected device is first attached; after that they are only replaced as
        /// whole new SensorReading objects through the private property setters, which raise the
        /// change notices.
        /// </summary>
        private SensorReading<Measurement> m_airTemperature;
        private SensorReading<Measurement> m_airPressure;
        private SensorReading<Measurement> m_materialTemperature1;

        #endregion


        #region Construction and Finalisation

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "3")]
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "1")]
        public MonitorXC30ViewModel(IDeviceService<IXCDevice> weatherStationService,
                                    IEventAggregator eventAggregator,
                                    IUnitService unitService,
                                    CompensationPolicyService compensationPolicyService)
        {
            Guard.ArgumentNotNull(weatherStationService, "weatherStationService");
            Guard.ArgumentNotNull(eventAggregator, "eventAggregator");
            Guard.ArgumentNotNull(unitService, "unitService");
            Guard.ArgumentNotNull(compensationPolicyService, "compensationPolicyService");
            m_unitService = unitService;
            m_eventAggregator = eventAggregator;
            m_eventAggregator.GetEvent<LocaleUnitChangedEvent>().Subscribe(HandleLocaleUnitChanged);
            m_eventAggregator.GetEvent<CalibrationNotificationChangedEvent>().Subscribe(HandleCalibrationNotificationChanged);
            m_compensationPolicyService = compensationPolicyService;
            m_compensationPolicyService.CompensationUpdated += EffectiveCompensationUpdated;
            m_hasNeverBeenAttached = true;
            ExpandMonitor = true;
            // Looked up once here and reused by every Create method and by
            // EffectiveMaterialTemperature.
            m_celsius = m_unitService.FindUnit("Celsius", "UT_TEMPERATURE");
            m_pascal = m_unitService.FindUnit("Pascal", "UT_PRESSURE");
           
            m_weatherStationService = weatherStationService;
            m_weatherStationService.CurrentChanged +=
                new EventHandler(m_weatherStationService_CurrentChanged);

            // A device that is already connected when the view model is built is attached right
            // away rather than waiting for CurrentChanged.
            if (m_weatherStationService.Current.ConnectionStatus == ConnectionStatus.Connected)
            {
                InitialiseConnection();
            }
        }

        /// <summary>
        /// Both properties are computed from the compensation policy service on each read, so
        /// raising their change notices is enough to refresh them.
        /// </summary>
        private void EffectiveCompensationUpdated(object sender, CompensationUpdatedEventArgs e)
        {
            RaisePropertyChanged("IsMaterialTemperatureFixed");
            RaisePropertyChanged("EffectiveMaterialTemperature");
        }

        /// <summary>
        /// EffectiveMaterialTemperature is notified even before attachment because it does not
        /// depend on the device; the three readings are re-converted from their stored values,
        /// which needs them to exist.
        /// </summary>
        private void HandleLocaleUnitChanged(IUnitService obj)
        {
            RaisePropertyChanged("EffectiveMaterialTemperature");
            if (m_hasNeverBeenAttached)
                return;
            UpdateAirTemperatureMeasurement();
            UpdateMaterialTemperature1Measurement();
            UpdateAirPressureMeasurement();
        }

        private void HandleCalibrationNotificationChanged(EventArgs obj)
        {
            // Before the first attachment the readings are null and cannot be rated.
            if (m_hasNeverBeenAttached)
                return;
            CheckSensorCalibrationStatuses();
        }

        private void m_weatherStationService_CurrentChanged(object sender, EventArgs e)
        {
            // Handlers come off the old device, and its statuses reset to None, before m_device is
            // replaced, so the previous device can no longer update this view model.
            UnhookSensorHandlers();
            InitialiseConnection();
        }

        /// <summary>
        /// m_device is replaced even when the new device is not connected; in that case only
        /// ConnectionStatus changes, which also publishes DeviceChangedEvent, and the readings keep
        /// their last values.
        /// </summary>
        private void InitialiseConnection()
        {
            m_device = m_weatherStationService.Current;
            ConnectionStatus = m_device.ConnectionStatus;
            if (m_device.ConnectionStatus == ConnectionStatus.Connected)
            {
                // Readings are built before the handlers are attached and before the flag is
                // cleared, so every later handler finds non-null readings.
                InitializeSensors();
                HookupSensorHandlers();

                SerialNumber = m_device.SerialNumber;
                m_hasNeverBeenAttached = false;

                // ExpandMonitor is an auto-property that raises nothing itself, so its change
                // notice is raised explicitly.
                ExpandMonitor = true;
                RaisePropertyChanged("ExpandMonitor");
            }
        }

        

        /// <summary>
        /// On Disconnected the last values are kept but marked NotAvailable; any other status only
        /// updates ConnectionStatus.
        /// </summary>
        private void XC30ConnectionStatusChanged(object sender, ConnectionStatusChangedEventArgs e)
        {
            ConnectionStatus = e.ConnectionStatus;
            if (e.ConnectionStatus == ConnectionStatus.Disconnected) CloseXC30();
        }

        #endregion

        #region Public Properties

        public ConnectionStatus ConnectionStatus
        {
            get { return m_connectionStatus; }
            // Each set, even with an unchanged value, raises PropertyChanged and also publishes a
            // DeviceChangedEvent with empty arguments for other listeners.
            private set
            {
                m_connectionStatus = value;
                RaisePropertyChanged("ConnectionStatus");
                m_eventAggregator.GetEvent<DeviceChangedEvent>().Publish(EventArgs.Empty);
            }
        }

        public CalibrationStatus ATSensorCalibrationStatus
        {
            get
            {
                return m_atSensorCalibrationStatus;
            }
            private set
            {
                m_atSensorCalibrationStatus = value;
                RaisePropertyChanged("ATSensorCalibrationStatus");
            }
        }

        public CalibrationStatus MT1SensorCalibrationStatus
        {
            get
            {
                return m_mt1SensorCalibrationStatus;
            }
            private set
            {
                m_mt1SensorCalibrationStatus = value;
                RaisePropertyChanged("MT1SensorCalibrationStatus");
            }
        }

        public CalibrationStatus DeviceCalibrationStatus
        {
            get
            {
                return m_deviceCalibrationStatus;
            }
            private set
            {
                m_deviceCalibrationStatus = value;
                RaisePropertyChanged("DeviceCalibrationStatus");
            }
        }

        /// <summary>
        /// With the DisplayCalibrationNotifications setting off nothing is set, so statuses keep
        /// their current values. Air and material temperature are rated from the reading's status
        /// and the external probe's own calibration date, or None when the device reports no info
        /// for that probe; an air pressure update instead rates the device as a whole from its own
        /// calibration date.
        /// </summary>
        private void CheckCalibrationStatus(string sensorName)
        {
            if (Settings.Default.DisplayCalibrationNotifications)
            {
                switch (sensorName)
                {
                    case "AirTemperature":
                        ATSensorCalibrationStatus = m_device.AirTemperatureDeviceInfo != null ? ExternalSensorCalibrationStatus(AirTemperature.Status, m_device.AirTemperatureDeviceInfo.CalibrationDate) : CalibrationStatus.None;
                        break;
                    case "AirPressure":
                        CheckDeviceCalibrationStatus();
                        break;
                    case "MaterialTemperature1":
                        MT1SensorCalibrationStatus = m_device.MaterialTemperature1DeviceInfo != null ? ExternalSensorCalibrationStatus(MaterialTemperature1.Status, m_device.MaterialTemperature1DeviceInfo.CalibrationDate) : CalibrationStatus.None; break;
                }
            }
        }

        /// <summary>
        /// Only the Connected or Reconnection states are rated; any other state gives None. The
        /// device is due one year after its calibration date: a due date already passed gives
        /// Expired, one within CalibrationNotificationPeriod days gives CalibrationDue, a later one
        /// gives Calibrated.
        /// </summary>
        private void CheckDeviceCalibrationStatus()
        {
            if (ConnectionStatus == ConnectionStatus.Connected || ConnectionStatus == ConnectionStatus.Reconnection)
            {
                var measurementDateCalibrationDue = m_device.CalibrationDate;
                var calibrationDueDate = measurementDateCalibrationDue.AddYears(1);
                if (calibrationDueDate <= System.DateTime.Now)
                {
                    DeviceCalibrationStatus = CalibrationStatus.Expired;
                }
                else if (calibrationDueDate > System.DateTime.Now && calibrationDueDate <= System.DateTime.Now.AddDays(Jalvifen.Properties.Settings.Default.CalibrationNotificationPeriod))
                {
                    DeviceCalibrationStatus = CalibrationStatus.CalibrationDue;
                }
                else
                {
                    DeviceCalibrationStatus = CalibrationStatus.Calibrated;
                }
            }
            else
            {
                DeviceCalibrationStatus = CalibrationStatus.None;
            }
        }

        /// <summary>
        /// The int status is cast to SensorStatus, and only Ok or Underrange readings are rated;
        /// any other status gives None. With a notification period of 30, a probe last calibrated
        /// eleven and a half months ago is due in about 15 days and gives CalibrationDue, one
        /// calibrated 13 months ago gives Expired, and one calibrated a month ago gives Calibrated.
        /// </summary>
        private static CalibrationStatus ExternalSensorCalibrationStatus(int sensorStatus, System.DateTime lastCalibratedDate)
        {
            var measurementStatus = (SensorStatus) sensorStatus;
            if (measurementStatus == SensorStatus.Ok || measurementStatus == SensorStatus.Underrange)
            {
                var calibrationDueDate = lastCalibratedDate.AddYears(1);
                if (calibrationDueDate <= System.DateTime.Now)
                {
                    return CalibrationStatus.Expired;
                }
                else if (calibrationDueDate > System.DateTime.Now && calibrationDueDate <= System.DateTime.Now.AddDays(Jalvifen.Properties.Settings.Default.CalibrationNotificationPeriod))
                {
                    return CalibrationStatus.CalibrationDue;
                }
                return CalibrationStatus.Calibrated;
            }
            return CalibrationStatus.None;
        }

        /// <summary>
        /// Reads straight from m_device, so it needs a device to have been set by
        /// InitialiseConnection.
        /// </summary>
        public DateTime DeviceCalibrationDate
        {
            get { return m_device.CalibrationDate; }
        }

        /// <summary>
        /// Uses the same one-year rule as CheckDeviceCalibrationStatus.
        /// </summary>
        public DateTime CalibrationDueDate
        {
            get { return DeviceCalibrationDate.AddYears(1); }
        }

        public SensorDeviceInfo AirTemperatureDeviceInfo
        {
            get { return m_device.AirTemperatureDeviceInfo; }
        }

        public SensorDeviceInfo AirPressureDeviceInfo
        {
            get { return m_device.AirPressureDeviceInfo; }
        }

        public SensorDeviceInfo MaterialTemperature1DeviceInfo
        {
            get { return m_device.MaterialTemperature1DeviceInfo; }
        }

        public string SerialNumber
        {
            get { return m_serialNumber; }
            private set
            {
                m_serialNumber = value;
                RaisePropertyChanged("SerialNumber");
            }
        }

        #endregion

        #region Private Event Handlers

        /// <summary>
        /// All three handlers are attached to the same SensorUpdated event and each ignores other
        /// sensor names, so one update rebuilds and re-rates only its own reading.
        /// </summary>
        private void HandleAirTemperatureUpdated(object sender, SensorUpdatedEventArgs e)
        {
            if (e.SensorName == "AirTemperature")
            {
                CreateAirTemperatureMeasurement();
                CheckCalibrationStatus(e.SensorName);
            }
        }

        private void HandleAirPressureUpdated(object sender, SensorUpdatedEventArgs e)
        {
            if (e.SensorName == "AirPressure")
            {
                CreateAirPressureMeasurement();
                CheckCalibrationStatus(e.SensorName);
            }
        }

        private void HandleMaterialTemperature1Updated(object sender, SensorUpdatedEventArgs e)
        {
            if (e.SensorName == "MaterialTemperature1")
            {
                CreateMaterialTemperature1Measurement();
                CheckCalibrationStatus(e.SensorName);
            }
        }

        #endregion

        #region Public Properties

        public SensorReading<Measurement> AirTemperature
        {
            get { return m_airTemperature; }
            private set
            {
                m_airTemperature = value;
                RaisePropertyChanged("AirTemperature");
            }
        }

        public SensorReading<Measurement> AirPressure
        {
            get { return m_airPressure; }
            private set
            {
                m_airPressure = value;
                RaisePropertyChanged("AirPressure");
            }
        }

        public SensorReading<Measurement> MaterialTemperature1
        {
            get { return m_materialTemperature1; }
            private set
            {
                m_materialTemperature1 = value;
                RaisePropertyChanged("MaterialTemperature1");
            }
        }

        public bool ExpandMonitor { get; set; }

        public bool IsMaterialTemperatureFixed
        {
            get
            {
                // True only when the material temperature policy is a FixedCompensationPolicy or a
                // type derived from it.
                return m_compensationPolicyService.MaterialTemperaturePolicy is FixedCompensationPolicy;
            }
        }

        public Measurement EffectiveMaterialTemperature
        {
            get
            {
                // The service's value is taken as Celsius and converted to the locale unit each
                // time the property is read.
                return new Measurement(m_compensationPolicyService.EffectiveMaterialTemperature, m_celsius).ToLocale();
            }
        }

        #endregion

        #region Private Functions

        /// <summary>
        /// Skips when no device is set; otherwise wraps the device's raw value in Celsius, converts
        /// it to the locale unit and stores a new SensorReading carrying the device's status.
        /// </summary>
        private void CreateMaterialTemperature1Measurement()
        {
            if (m_device == null) return;

            var sensorData = m_device.MaterialTemperature1;
            var reading = new Measurement(sensorData.ValueOf, m_celsius).ToLocale();
            MaterialTemperature1 = new SensorReading<Measurement>("MaterialTemperature1", reading,
                                                                  sensorData.Status);
        }

        private void CreateAirTemperatureMeasurement()
        {
            if (m_device == null) return;

            var sensorData = m_device.AirTemperature;
            var reading = new Measurement(sensorData.ValueOf, m_celsius).ToLocale();
            AirTemperature = new SensorReading<Measurement>("AirTemperature", reading, sensorData.Status);
        }

        /// <summary>
        /// Same steps as the temperature readings, but the raw value is taken as Pascal.
        /// </summary>
        private void CreateAirPressureMeasurement()
        {
            if (m_device == null) return;

            var sensorData = m_device.AirPressure;
            var reading = new Measurement(sensorData.ValueOf, m_pascal).ToLocale();
            AirPressure = new SensorReading<Measurement>("AirPressure", reading, sensorData.Status);
        }





        /// <summary>
        /// Re-converts the stored measurement to the current locale unit and keeps the stored
        /// status; it runs only after attachment, when the reading is not null.
        /// </summary>
        private void UpdateMaterialTemperature1Measurement()
        {
            var reading = MaterialTemperature1.ValueOf;
            var status = MaterialTemperature1.Status;
            MaterialTemperature1 = new SensorReading<Measurement>("MaterialTemperature1", reading.ToLocale(), status);
        }

        private void UpdateAirTemperatureMeasurement()
        {
            var reading = AirTemperature.ValueOf;
            var status = AirTemperature.Status;
            AirTemperature = new SensorReading<Measurement>("AirTemperature", reading.ToLocale(), status);
        }

        private void UpdateAirPressureMeasurement()
        {
            var reading = AirPressure.ValueOf;
            var status = AirPressure.Status;
            AirPressure = new SensorReading<Measurement>("AirPressure", reading.ToLocale(), status);
        }



        /// <summary>
        /// A disconnect only marks readings NotAvailable; handlers stay on the device until the
        /// service's current device changes.
        /// </summary>
        private void CloseXC30()
        {
            UpdateSensorsToNotAvailable();
        }

        /// <summary>
        /// Called once per connected device from InitialiseConnection; UnhookSensorHandlers removes
        /// exactly these four subscriptions.
        /// </summary>
        private void HookupSensorHandlers()
        {
            m_device.ConnectionStatusChanged +=
                            new EventHandler<ConnectionStatusChangedEventArgs>(XC30ConnectionStatusChanged);
            m_device.SensorUpdated += HandleAirTemperatureUpdated;
            m_device.SensorUpdated += HandleAirPressureUpdated;
            m_device.SensorUpdated += HandleMaterialTemperature1Updated;
        }

        /// <summary>
        /// Does nothing while no device has been set; besides detaching, it resets all three
        /// calibration statuses to None.
        /// </summary>
        private void UnhookSensorHandlers()
        {
            if (m_device != null)
            {
                m_device.ConnectionStatusChanged -=
                    new EventHandler<ConnectionStatusChangedEventArgs>(
                        XC30ConnectionStatusChanged);
                m_device.SensorUpdated -= HandleAirTemperatureUpdated;
                m_device.SensorUpdated -= HandleAirPressureUpdated;
                m_device.SensorUpdated -= HandleMaterialTemperature1Updated;
                ResetCalibrationStatus();
            }
        }

        private void ResetCalibrationStatus()
        {
            ATSensorCalibrationStatus = CalibrationStatus.None;
            DeviceCalibrationStatus = CalibrationStatus.None;
            MT1SensorCalibrationStatus = CalibrationStatus.None;
        }

        /// <summary>
        /// The readings must exist before CheckSensorCalibrationStatuses, because the temperature
        /// ratings read AirTemperature.Status and MaterialTemperature1.Status.
        /// </summary>
        private void InitializeSensors()
        {
            CreateAirTemperatureMeasurement();
            CreateAirPressureMeasurement();
            CreateMaterialTemperature1Measurement();
            CheckSensorCalibrationStatuses();
        }

        private void CheckSensorCalibrationStatuses()
        {
            if (m_device != null)
            {
                // Resetting first means that with notifications turned off the statuses end as
                // None instead of keeping earlier values.
                ResetCalibrationStatus();
                CheckCalibrationStatus("AirTemperature");
                CheckCalibrationStatus("AirPressure");
                CheckCalibrationStatus("MaterialTemperature1");
            }
        }

        /// <summary>
        /// Each reading keeps its name, value and unit and only its status becomes NotAvailable, so
        /// the display keeps the last known value.
        /// </summary>
        private void UpdateSensorsToNotAvailable()
        {
            AirTemperature = new SensorReading<Measurement>(AirTemperature.SensorName, AirTemperature.ValueOf,
                                                            (int)SensorStatus.NotAvailable,
                                                            AirTemperature.Unit);
            AirPressure = new SensorReading<Measurement>(AirPressure.SensorName, AirPressure.ValueOf,
                                                         (int)SensorStatus.NotAvailable,
                                                         AirPressure.Unit);
            MaterialTemperature1 = new SensorReading<Measurement>(MaterialTemperature1.SensorName,
                                                                  MaterialTemperature1.ValueOf,
                                                                  (int)SensorStatus.NotAvailable,
                                                                  MaterialTemperature1.Unit);
        }
        #endregion
    }
}
