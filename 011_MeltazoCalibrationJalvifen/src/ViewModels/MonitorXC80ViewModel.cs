/*
 * Shows live readings from the current XC device held by a device service, converting each raw
 * sensor value into the user's locale unit and tracking a calibration status for each sensor and
 * for the device. The constructor subscribes to locale, calibration-notification, compensation and
 * current-device events, then calls InitialiseConnection if the current device is already
 * connected. InitialiseConnection builds every reading, hooks the device's events and sets
 * m_hasAttached. Every SensorUpdated event reaches all seven sensor handlers, and each one filters
 * by sensor name. A locale change reconverts the stored readings without asking the device again,
 * and a disconnect keeps each reading's last value but marks it NotAvailable.
 */
namespace Meltazo.Calibration.Jalvifen.ViewModels {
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

    /// <summary>
    /// A view reads these properties. Except for ExpandMonitor, each property with a private setter
    /// raises PropertyChanged under its own name on every assignment, even when the value has not
    /// changed.
    /// </summary>
    public class MonitorXC80ViewModel : ViewModelBase {
        #region Private Fields

        /// <summary>
        /// Supplies the current device, and its CurrentChanged event triggers a switch to the new
        /// device. It is fixed for the life of the view model.
        /// </summary>
        private readonly IDeviceService<IXCDevice> m_weatherStationService;
        /// <summary>
        /// The device being shown. It stays null until InitialiseConnection runs, which is why the
        /// Create methods and UnhookSensorHandlers check for null first.
        /// </summary>
        private IXCDevice m_device;

        /// <summary>
        /// Set from the device when a connection is initialised, and later from the device's
        /// ConnectionStatusChanged event. CheckDeviceCalibrationStatus branches on it.
        /// </summary>
        private ConnectionStatus m_connectionStatus;

        /// <summary>
        /// CheckSensorCalibrationStatuses and UnhookSensorHandlers reset these per-sensor statuses
        /// to None before they are recomputed.
        /// </summary>
        private CalibrationStatus m_atSensorCalibrationStatus;
        private CalibrationStatus m_mt1SensorCalibrationStatus;
        private CalibrationStatus m_mt2SensorCalibrationStatus;
        private CalibrationStatus m_mt3SensorCalibrationStatus;
        /// <summary>
        /// Derived from the device's own calibration date when AirPressure or AirHumidity is
        /// checked, not from an external sensor.
        /// </summary>
        private CalibrationStatus m_deviceCalibrationStatus;

        private string m_serialNumber = string.Empty;

        /// <summary>
        /// The readings are held already converted to the locale unit. They are null until the
        /// first connected device is initialised.
        /// </summary>
        private SensorReading<Measurement> m_airTemperature;
        private SensorReading<Measurement> m_airPressure;
        private SensorReading<Measurement> m_airHumidity;
        private SensorReading<Measurement> m_materialTemperature1;
        private SensorReading<Measurement> m_materialTemperature2;
        private SensorReading<Measurement> m_materialTemperature3;
        private SensorReading<Measurement> m_partialPressureOfWaterVapor;

        /// <summary>
        /// Set once a connected device has been initialised. It guards the locale reconversion,
        /// because the Update methods read properties of these readings, which are null before
        /// then.
        /// </summary>
        private bool m_hasAttached;

        /// <summary>
        /// The base units in which the device's raw numbers are read before ToLocale converts them
        /// for display.
        /// </summary>
        private IUnit m_celsius;
        private IUnit m_pascal;
        private IUnit m_relativeHumidity;
        private IEventAggregator m_eventAggregator;
        private CompensationPolicyService m_compensationPolicyService;
        private IUnitService m_unitService;

        #endregion

        #region Constructor

        [SuppressMessage( "Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "3" )]
        [SuppressMessage( "Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0" )]
        [SuppressMessage( "Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "1" )]
        public MonitorXC80ViewModel(IDeviceService<IXCDevice> weatherStationService, IEventAggregator eventAggregator, IUnitService unitService, CompensationPolicyService compensationPolicyService) {
            // All four dependencies are checked before any event subscription is made.
            Guard.ArgumentNotNull( weatherStationService, "weatherStationService" );
            Guard.ArgumentNotNull( eventAggregator, "eventAggregator" );
            Guard.ArgumentNotNull( unitService, "unitService" );
            Guard.ArgumentNotNull( compensationPolicyService, "compensationPolicyService" );

            m_unitService = unitService;

            m_eventAggregator = eventAggregator;
            // The subscriptions are made before any device is attached, so a locale or
            // notification change at any point reaches this instance.
            m_eventAggregator.GetEvent<LocaleUnitChangedEvent>().Subscribe( HandleLocaleUnitChanged );
            m_eventAggregator.GetEvent<CalibrationNotificationChangedEvent>().Subscribe( HandleCalibrationNotificationChanged );
            m_compensationPolicyService = compensationPolicyService;
            // A compensation change only affects the two computed properties, so this handler just
            // raises notifications for them.
            m_compensationPolicyService.CompensationUpdated += EffectiveCompensationUpdated;

            m_hasAttached = false;
            // This is assigned in the constructor, where no binding can be listening yet, so no
            // notification is raised.
            ExpandMonitor = true;

            // The units must be looked up before InitialiseConnection can run below, because the
            // Create methods use them to build each Measurement.
            m_celsius = m_unitService.FindUnit( "Celsius", "UT_TEMPERATURE" );
            m_pascal = m_unitService.FindUnit( "Pascal", "UT_PRESSURE" );
            m_relativeHumidity = m_unitService.FindUnit( "RelativeHumidity", "UT_HUMIDITY" );

            m_weatherStationService = weatherStationService;
            // The handler is subscribed before Current is checked, so a device swapped in later
            // still triggers InitialiseConnection.
            m_weatherStationService.CurrentChanged += m_weatherStationService_CurrentChanged;

            // A device that is not connected at construction is not taken here: m_device stays
            // null and ConnectionStatus keeps its default until CurrentChanged fires.
            if( m_weatherStationService.Current.ConnectionStatus == ConnectionStatus.Connected ) {
                InitialiseConnection();
            }
        }

        /// <summary>
        /// The policy type decides IsMaterialTemperatureFixed and the service supplies
        /// EffectiveMaterialTemperature, so both may change with any policy update.
        /// </summary>
        private void EffectiveCompensationUpdated(object sender, CompensationUpdatedEventArgs e) {
            RaisePropertyChanged( "IsMaterialTemperatureFixed" );
            RaisePropertyChanged( "EffectiveMaterialTemperature" );
        }


        /// <summary>
        /// EffectiveMaterialTemperature is computed on every read and only needs a notification.
        /// The stored readings are reconverted only after attach, because before that they are
        /// null.
        /// </summary>
        private void HandleLocaleUnitChanged(IUnitService obj) {
            RaisePropertyChanged( "EffectiveMaterialTemperature" );
            if( m_hasAttached ) {
                UpdateAirTemperatureMeasurement();
                UpdateAirPressureMeasurement();
                UpdateMaterialTemperature1Measurement();
                UpdateMaterialTemperature2Measurement();
                UpdateMaterialTemperature3Measurement();
                UpdatePartialPressureOfWaterVaporMeasurement();
                UpdateAirHumidityMeasurement();
            }
        }

        /// <summary>
        /// Reconverts the stored humidity to the new locale and keeps its status. A reading whose
        /// value equals Measurement.Null is left untouched.
        /// </summary>
        private void UpdateAirHumidityMeasurement() {
            Measurement air_humidity = AirHumidity.ValueOf;
            if( air_humidity == Measurement.Null ) {
                return;
            }

            int status = AirHumidity.Status;
            AirHumidity = new SensorReading<Measurement>( "AirHumidity", air_humidity.ToLocale(), status );
        }

        /// <summary>
        /// Recomputes every calibration status, so a change to the notification setting or the
        /// period shows without waiting for the next sensor update.
        /// </summary>
        private void HandleCalibrationNotificationChanged(EventArgs obj) {
            CheckSensorCalibrationStatuses();
        }

        /// <summary>
        /// The handlers must be unhooked first, because UnhookSensorHandlers detaches from whatever
        /// m_device holds and InitialiseConnection overwrites m_device with the new device.
        /// </summary>
        private void m_weatherStationService_CurrentChanged(object sender, EventArgs e) {
            UnhookSensorHandlers();
            InitialiseConnection();
        }

        #endregion Constructor

        #region Public Properties

        /// <summary>
        /// Besides PropertyChanged, every assignment also publishes DeviceChangedEvent, so other
        /// parts of the app hear about each connect, disconnect or device swap.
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
                RaisePropertyChanged( "ConnectionStatus" );
                m_eventAggregator.GetEvent<DeviceChangedEvent>().Publish( EventArgs.Empty );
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
                RaisePropertyChanged( "ATSensorCalibrationStatus" );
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
                RaisePropertyChanged( "MT1SensorCalibrationStatus" );
            }
        }

        public CalibrationStatus MT2SensorCalibrationStatus
        {
            get
            {
                return m_mt2SensorCalibrationStatus;
            }
            private set
            {
                m_mt2SensorCalibrationStatus = value;
                RaisePropertyChanged( "MT2SensorCalibrationStatus" );
            }
        }

        public CalibrationStatus MT3SensorCalibrationStatus
        {
            get
            {
                return m_mt3SensorCalibrationStatus;
            }
            private set
            {
                m_mt3SensorCalibrationStatus = value;
                RaisePropertyChanged( "MT3SensorCalibrationStatus" );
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
                RaisePropertyChanged( "DeviceCalibrationStatus" );
            }
        }

        /// <summary>
        /// Reads through m_device, so a binding that evaluates it before a device is taken
        /// dereferences null.
        /// </summary>
        public DateTime DeviceCalibrationDate
        {
            get
            {
                return m_device.CalibrationDate;
            }
        }

        /// <summary>
        /// The due date is exactly one calendar year after the device calibration date, the same
        /// rule that CheckDeviceCalibrationStatus applies.
        /// </summary>
        public DateTime CalibrationDueDate
        {
            get
            {
                return DeviceCalibrationDate.AddYears( 1 );
            }
        }

        /// <summary>
        /// This can be null when no external sensor info exists, and CheckCalibrationStatus maps
        /// that case to CalibrationStatus.None.
        /// </summary>
        public SensorDeviceInfo AirTemperatureDeviceInfo
        {
            get
            {
                return m_device.AirTemperatureDeviceInfo;
            }
        }

        public SensorDeviceInfo AirPressureDeviceInfo
        {
            get
            {
                return m_device.AirPressureDeviceInfo;
            }
        }

        public SensorDeviceInfo MaterialTemperature1DeviceInfo
        {
            get
            {
                return m_device.MaterialTemperature1DeviceInfo;
            }
        }

        public SensorDeviceInfo MaterialTemperature2DeviceInfo
        {
            get
            {
                return m_device.MaterialTemperature2DeviceInfo;
            }
        }

        public SensorDeviceInfo MaterialTemperature3DeviceInfo
        {
            get
            {
                return m_device.MaterialTemperature3DeviceInfo;
            }
        }

        /// <summary>
        /// Stays empty until a connected device is initialised, and it is not cleared on
        /// disconnect.
        /// </summary>
        public string SerialNumber
        {
            get
            {
                return m_serialNumber;
            }
            private set
            {
                m_serialNumber = value;
                RaisePropertyChanged( "SerialNumber" );
            }
        }

        public SensorReading<Measurement> AirTemperature
        {
            get
            {
                return m_airTemperature;
            }
            private set
            {
                m_airTemperature = value;
                RaisePropertyChanged( "AirTemperature" );
            }
        }

        public SensorReading<Measurement> AirPressure
        {
            get
            {
                return m_airPressure;
            }
            private set
            {
                m_airPressure = value;
                RaisePropertyChanged( "AirPressure" );
            }
        }

        public SensorReading<Measurement> AirHumidity
        {
            get
            {
                return m_airHumidity;
            }
            private set
            {
                m_airHumidity = value;
                RaisePropertyChanged( "AirHumidity" );
            }
        }

        public SensorReading<Measurement> MaterialTemperature1
        {
            get
            {
                return m_materialTemperature1;
            }
            private set
            {
                m_materialTemperature1 = value;
                RaisePropertyChanged( "MaterialTemperature1" );
            }
        }

        public SensorReading<Measurement> MaterialTemperature2
        {
            get
            {
                return m_materialTemperature2;
            }
            private set
            {
                m_materialTemperature2 = value;
                RaisePropertyChanged( "MaterialTemperature2" );
            }
        }

        public SensorReading<Measurement> MaterialTemperature3
        {
            get
            {
                return m_materialTemperature3;
            }
            private set
            {
                m_materialTemperature3 = value;
                RaisePropertyChanged( "MaterialTemperature3" );
            }
        }

        public SensorReading<Measurement> PartialPressureOfWaterVapor
        {
            get
            {
                return m_partialPressureOfWaterVapor;
            }
            private set
            {
                m_partialPressureOfWaterVapor = value;
                RaisePropertyChanged( "PartialPressureOfWaterVapor" );
            }
        }

        /// <summary>
        /// An auto-property with no notification, so InitialiseConnection raises the ExpandMonitor
        /// notification itself after setting it.
        /// </summary>
        public bool ExpandMonitor {
            get; set;
        }

        public bool IsMaterialTemperatureFixed {
            get {
                // True when the current policy is a FixedCompensationPolicy or a type derived from
                // it, since the check uses "is".
                return m_compensationPolicyService.MaterialTemperaturePolicy is FixedCompensationPolicy;
            }
        }

        public Measurement EffectiveMaterialTemperature
        {
            get
            {
                // The service value is treated as Celsius and converted on each read, so a locale
                // change only needs a property notification to show the new unit.
                return new Measurement( m_compensationPolicyService.EffectiveMaterialTemperature, m_celsius ).ToLocale();
            }
        }
        #endregion

        #region Private Methods

        /// <summary>
        /// The status is published before the readings are marked unavailable. Handlers stay
        /// attached, so a later reconnect on the same device still updates this model.
        /// </summary>
        private void XC80ConnectionStatusChanged(object sender, ConnectionStatusChangedEventArgs e) {
            ConnectionStatus = e.ConnectionStatus;
            if( e.ConnectionStatus == ConnectionStatus.Disconnected ) {
                CloseXC80();
            }
        }

        /// <summary>
        /// When notifications are disabled, no status is assigned. Called from
        /// CheckSensorCalibrationStatuses, the statuses therefore stay at the None it has just set.
        /// Sensor names that match no case, such as PartialPressureOfWaterVapor, are ignored.
        /// </summary>
        private void CheckCalibrationStatus(string sensorName) {
            if( Settings.Default.DisplayCalibrationNotifications ) {
                switch( sensorName ) {
                    case "AirTemperature":
                        // An external sensor that reports no device info gets None. Otherwise its
                        // reading's current Status and its own calibration date decide the result.
                        ATSensorCalibrationStatus = ( m_device.AirTemperatureDeviceInfo != null ) ? ExternalSensorCalibrationStatus( AirTemperature.Status, m_device.AirTemperatureDeviceInfo.CalibrationDate ) : CalibrationStatus.None;
                        break;

                    case "AirPressure":
                        // AirPressure and AirHumidity both map to the device-level check, so a
                        // full recheck evaluates the device status twice with the same outcome.
                        CheckDeviceCalibrationStatus();
                        break;

                    case "MaterialTemperature1":
                        MT1SensorCalibrationStatus = ( m_device.MaterialTemperature1DeviceInfo != null ) ? ExternalSensorCalibrationStatus( MaterialTemperature1.Status, m_device.MaterialTemperature1DeviceInfo.CalibrationDate ) : CalibrationStatus.None;
                        break;

                    case "MaterialTemperature2":
                        MT2SensorCalibrationStatus = ( m_device.MaterialTemperature2DeviceInfo != null ) ? ExternalSensorCalibrationStatus( MaterialTemperature2.Status, m_device.MaterialTemperature2DeviceInfo.CalibrationDate ) : CalibrationStatus.None;
                        break;

                    case "MaterialTemperature3":
                        MT3SensorCalibrationStatus = ( m_device.MaterialTemperature3DeviceInfo != null ) ? ExternalSensorCalibrationStatus( MaterialTemperature3.Status, m_device.MaterialTemperature3DeviceInfo.CalibrationDate ) : CalibrationStatus.None;
                        break;

                    case "AirHumidity":
                        CheckDeviceCalibrationStatus();
                        break;
                }
            }
        }

        /// <summary>
        /// Only Connected and NotCalibrated get a date-based status, and every other connection
        /// state gives None. With a notification period of 30 days, a due date 20 days away gives
        /// CalibrationDue, 40 days away gives Calibrated, and a due date already passed gives
        /// Expired.
        /// </summary>
        private void CheckDeviceCalibrationStatus() {
            switch( ConnectionStatus ) {
                case ConnectionStatus.Connected:
                case ConnectionStatus.NotCalibrated:
                    DateTime lastCalibrated = m_device.CalibrationDate;
                    DateTime calibrationDue = lastCalibrated.AddYears( 1 );

                    // A due date equal to the current time already counts as Expired, and the
                    // checks return at the first match, so Expired takes precedence over
                    // CalibrationDue.
                    if( calibrationDue <= DateTime.Now ) {
                        DeviceCalibrationStatus = CalibrationStatus.Expired;
                        return;
                    }

                    if( calibrationDue > DateTime.Now ) {
                        // CalibrationNotificationPeriod is read in days, so the warning window is
                        // the final stretch of the year before the due date.
                        if( calibrationDue <= DateTime.Now.AddDays( Settings.Default.CalibrationNotificationPeriod ) ) {
                            DeviceCalibrationStatus = CalibrationStatus.CalibrationDue;
                            return;
                        }
                    }

                    DeviceCalibrationStatus = CalibrationStatus.Calibrated;
                    break;

                default:
                    DeviceCalibrationStatus = CalibrationStatus.None;
                    break;
            }
        }

        /// <summary>
        /// The sensor status integer is cast to SensorStatus. Only OK and NotCalibrated get a
        /// date-based result, computed by the same one-year rule and notification window as the
        /// device check. Any other status returns None.
        /// </summary>
        private static CalibrationStatus ExternalSensorCalibrationStatus(int sensorStatus, DateTime lastCalibratedDate) {
            var status = (SensorStatus)sensorStatus;
            if( status == SensorStatus.OK || status == SensorStatus.NotCalibrated ) {
                DateTime calibrationDue = lastCalibratedDate.AddYears( 1 );
                if( calibrationDue <= DateTime.Now ) {
                    return CalibrationStatus.Expired;
                }

                if( calibrationDue > DateTime.Now ) {
                    if( calibrationDue <= DateTime.Now.AddDays( Settings.Default.CalibrationNotificationPeriod ) ) {
                        return CalibrationStatus.CalibrationDue;
                    }
                }

                return CalibrationStatus.Calibrated;
            }

            return CalibrationStatus.None;
        }

        /// <summary>
        /// The device raises one SensorUpdated event for every sensor, and this handler acts only
        /// on its own name. The reading is rebuilt before the calibration check because the check
        /// reads the new reading's Status.
        /// </summary>
        private void HandleAirTemperatureUpdated(object sender, SensorUpdatedEventArgs e) {
            if( e.SensorName == "AirTemperature" ) {
                CreateAirTemperatureMeasurement();
                CheckCalibrationStatus( e.SensorName );
            }
        }

        private void HandleAirPressureUpdated(object sender, SensorUpdatedEventArgs e) {
            if( e.SensorName == "AirPressure" ) {
                CreateAirPressureMeasurement();
                CheckCalibrationStatus( e.SensorName );
            }
        }

        private void HandleAirHumidityUpdated(object sender, SensorUpdatedEventArgs e) {
            if( e.SensorName == "AirHumidity" ) {
                CreateAirHumidityMeasurement();
                CheckCalibrationStatus( e.SensorName );
            }
        }

        private void HandleMaterialTemperature1Updated(object sender, SensorUpdatedEventArgs e) {
            if( e.SensorName == "MaterialTemperature1" ) {
                CreateMaterialTemperature1Measurement();
                CheckCalibrationStatus( e.SensorName );
            }
        }

        private void HandleMaterialTemperature2Updated(object sender, SensorUpdatedEventArgs e) {
            if( e.SensorName == "MaterialTemperature2" ) {
                CreateMaterialTemperature2Measurement();
                CheckCalibrationStatus( e.SensorName );
            }
        }

        private void HandleMaterialTemperature3Updated(object sender, SensorUpdatedEventArgs e) {
            if( e.SensorName == "MaterialTemperature3" ) {
                CreateMaterialTemperature3Measurement();
                CheckCalibrationStatus( e.SensorName );
            }
        }

        /// <summary>
        /// Water vapour pressure has no calibration status, so no calibration check follows the
        /// rebuild.
        /// </summary>
        private void HandlePartialPressureOfWaterVaporUpdated(object sender, SensorUpdatedEventArgs e) {
            if( e.SensorName == "PartialPressureOfWaterVapor" ) {
                CreatePartialPressureOfWaterVaporMeasurement();
            }
        }

        /// <summary>
        /// Reads the device's raw value as Celsius, converts it to the locale unit and keeps the
        /// device's status alongside it.
        /// </summary>
        private void CreateMaterialTemperature1Measurement() {
            if( m_device == null ) {
                return;
            }

            SensorReading sensor = m_device.MaterialTemperature1;
            Measurement material_temperature = new Measurement( sensor.ValueOf, m_celsius ).ToLocale();
            MaterialTemperature1 = new SensorReading<Measurement>( "MaterialTemperature1", material_temperature, sensor.Status );
        }

        private void CreateMaterialTemperature2Measurement() {
            if( m_device == null ) {
                return;
            }

            SensorReading sensor = m_device.MaterialTemperature2;
            Measurement material_temperature = new Measurement( sensor.ValueOf, m_celsius ).ToLocale();
            MaterialTemperature2 = new SensorReading<Measurement>( "MaterialTemperature2", material_temperature, sensor.Status );
        }

        private void CreateMaterialTemperature3Measurement() {
            if( m_device == null ) {
                return;
            }

            SensorReading sensor = m_device.MaterialTemperature3;
            Measurement material_temperature = new Measurement( sensor.ValueOf, m_celsius ).ToLocale();
            MaterialTemperature3 = new SensorReading<Measurement>( "MaterialTemperature3", material_temperature, sensor.Status );
        }

        private void CreatePartialPressureOfWaterVaporMeasurement() {
            if( m_device == null ) {
                return;
            }

            // This is the only sensor whose device reading is checked for null. An absent sensor
            // becomes a Measurement.Null reading marked NotFitted, which the locale update then
            // skips.
            SensorReading sensor = m_device.PartialPressureOfWaterVapor;
            if( sensor == null ) {
                PartialPressureOfWaterVapor = new SensorReading<Measurement>( "PartialPressureOfWaterVapor", Measurement.Null, (int)SensorStatus.NotFitted );
                return;
            }

            // The raw value is read as Pascal, the same base unit used for air pressure.
            Measurement wv_partial_pressure = new Measurement( sensor.ValueOf, m_pascal ).ToLocale();
            PartialPressureOfWaterVapor = new SensorReading<Measurement>( "PartialPressureOfWaterVapor", wv_partial_pressure, sensor.Status );
        }

        private void CreateAirTemperatureMeasurement() {
            if( m_device == null ) {
                return;
            }

            SensorReading sensor = m_device.AirTemperature;
            Measurement air_temperature = new Measurement( sensor.ValueOf, m_celsius ).ToLocale();
            AirTemperature = new SensorReading<Measurement>( "AirTemperature", air_temperature, sensor.Status );
        }

        private void CreateAirPressureMeasurement() {
            if( m_device == null ) {
                return;
            }

            SensorReading sensor = m_device.AirPressure;
            Measurement air_pressure = new Measurement( sensor.ValueOf, m_pascal ).ToLocale();
            AirPressure = new SensorReading<Measurement>( "AirPressure", air_pressure, sensor.Status );
        }

        private void CreateAirHumidityMeasurement() {
            if( m_device == null ) {
                return;
            }

            SensorReading sensor = m_device.AirHumidity;
            Measurement air_humidity = new Measurement( sensor.ValueOf, m_relativeHumidity ).ToLocale();
            AirHumidity = new SensorReading<Measurement>( "AirHumidity", air_humidity, sensor.Status );
        }

        /// <summary>
        /// Reconverts the stored reading to the current locale and keeps its status, without
        /// touching the device. It assumes the reading exists, which the m_hasAttached guard in
        /// HandleLocaleUnitChanged ensures.
        /// </summary>
        private void UpdateMaterialTemperature1Measurement() {
            Measurement material_temperature = MaterialTemperature1.ValueOf;
            int status = MaterialTemperature1.Status;

            MaterialTemperature1 = new SensorReading<Measurement>( "MaterialTemperature1", material_temperature.ToLocale(), status );
        }

        private void UpdateMaterialTemperature2Measurement() {
            Measurement material_temperature = MaterialTemperature2.ValueOf;
            int status = MaterialTemperature2.Status;

            MaterialTemperature2 = new SensorReading<Measurement>( "MaterialTemperature2", material_temperature.ToLocale(), status );
        }

        private void UpdateMaterialTemperature3Measurement() {
            Measurement material_temperature = MaterialTemperature3.ValueOf;
            int status = MaterialTemperature3.Status;

            MaterialTemperature3 = new SensorReading<Measurement>( "MaterialTemperature3", material_temperature.ToLocale(), status );
        }

        private void UpdateAirTemperatureMeasurement() {
            Measurement air_temperature = AirTemperature.ValueOf;
            int status = AirTemperature.Status;

            AirTemperature = new SensorReading<Measurement>( "AirTemperature", air_temperature.ToLocale(), status );
        }

        private void UpdateAirPressureMeasurement() {
            Measurement air_pressure = AirPressure.ValueOf;
            int status = AirPressure.Status;

            AirPressure = new SensorReading<Measurement>( "AirPressure", air_pressure.ToLocale(), status );
        }

        /// <summary>
        /// Skips a reading holding Measurement.Null, such as the NotFitted placeholder, and
        /// otherwise reconverts the stored value like the other Update methods.
        /// </summary>
        private void UpdatePartialPressureOfWaterVaporMeasurement() {
            Measurement wv_partial_pressure = PartialPressureOfWaterVapor.ValueOf;
            if( wv_partial_pressure == Measurement.Null ) {
                return;
            }

            int status = PartialPressureOfWaterVapor.Status;
            PartialPressureOfWaterVapor = new SensorReading<Measurement>( "PartialPressureOfWaterVapor", wv_partial_pressure.ToLocale(), status );
        }

        /// <summary>
        /// Only the displayed readings change. The device reference and its event handlers stay in
        /// place.
        /// </summary>
        private void CloseXC80() {
            UpdateSensorsToNotAvailable();
        }

        /// <summary>
        /// The current device is always taken and its status mirrored, even if it is not connected.
        /// Only a connected device gets readings, handlers, a serial number and the attached flag.
        /// Readings are built before handlers are hooked, so an event never finds a missing
        /// reading.
        /// </summary>
        private void InitialiseConnection() {
            m_device = m_weatherStationService.Current;
            ConnectionStatus = m_device.ConnectionStatus;
            if( m_device.ConnectionStatus == ConnectionStatus.Connected ) {
                InitializeSensors();
                HookupSensorHandlers();
                SerialNumber = m_device.SerialNumber;
                // Set only after every reading exists, so a later locale change can safely
                // reconvert all of them.
                m_hasAttached = true;
                ExpandMonitor = true;
                // ExpandMonitor does not notify on its own, so the notification is raised here
                // explicitly.
                RaisePropertyChanged( "ExpandMonitor" );
                RaisePropertyChanged( "EffectiveMaterialTemperature" );
            }
        }

        /// <summary>
        /// Each subscription here has a matching removal in UnhookSensorHandlers. Running this
        /// twice on the same device without unhooking would deliver every event twice.
        /// </summary>
        private void HookupSensorHandlers() {
            m_device.ConnectionStatusChanged += XC80ConnectionStatusChanged;
            m_device.SensorUpdated += HandleAirTemperatureUpdated;
            m_device.SensorUpdated += HandleAirPressureUpdated;
            m_device.SensorUpdated += HandleAirHumidityUpdated;
            m_device.SensorUpdated += HandleMaterialTemperature1Updated;
            m_device.SensorUpdated += HandleMaterialTemperature2Updated;
            m_device.SensorUpdated += HandleMaterialTemperature3Updated;
            m_device.SensorUpdated += HandlePartialPressureOfWaterVaporUpdated;
        }

        /// <summary>
        /// The null check covers a device swap when no device was ever taken, for example when the
        /// first device was disconnected at construction. Resetting the statuses clears values that
        /// belonged to the old device.
        /// </summary>
        private void UnhookSensorHandlers() {
            if( m_device != null ) {
                m_device.ConnectionStatusChanged -= XC80ConnectionStatusChanged;
                m_device.SensorUpdated -= HandleAirTemperatureUpdated;
                m_device.SensorUpdated -= HandleAirPressureUpdated;
                m_device.SensorUpdated -= HandleAirHumidityUpdated;
                m_device.SensorUpdated -= HandleMaterialTemperature1Updated;
                m_device.SensorUpdated -= HandleMaterialTemperature2Updated;
                m_device.SensorUpdated -= HandleMaterialTemperature3Updated;
                m_device.SensorUpdated -= HandlePartialPressureOfWaterVaporUpdated;
                ResetCalibrationStatus();
            }
        }

        private void ResetCalibrationStatus() {
            ATSensorCalibrationStatus = CalibrationStatus.None;
            DeviceCalibrationStatus = CalibrationStatus.None;
            MT1SensorCalibrationStatus = CalibrationStatus.None;
            MT2SensorCalibrationStatus = CalibrationStatus.None;
            MT3SensorCalibrationStatus = CalibrationStatus.None;
        }

        /// <summary>
        /// The calibration statuses are checked last, because the external sensor checks read the
        /// Status of the readings created just above.
        /// </summary>
        private void InitializeSensors() {
            CreateAirTemperatureMeasurement();
            CreateAirPressureMeasurement();
            CreateAirHumidityMeasurement();
            CreateMaterialTemperature1Measurement();
            CreateMaterialTemperature2Measurement();
            CreateMaterialTemperature3Measurement();
            CreatePartialPressureOfWaterVaporMeasurement();
            CheckSensorCalibrationStatuses();
        }

        /// <summary>
        /// Every status is reset to None before the checks, so any status that
        /// CheckCalibrationStatus does not assign, such as when notifications are turned off, ends
        /// up as None.
        /// </summary>
        private void CheckSensorCalibrationStatuses() {
            if( m_device != null ) {
                ResetCalibrationStatus();
                CheckCalibrationStatus( "AirTemperature" );
                CheckCalibrationStatus( "AirPressure" );
                CheckCalibrationStatus( "MaterialTemperature1" );
                CheckCalibrationStatus( "MaterialTemperature2" );
                CheckCalibrationStatus( "MaterialTemperature3" );
                CheckCalibrationStatus( "AirHumidity" );
            }
        }

        /// <summary>
        /// Keeps each reading's last value and unit and changes only its status to NotAvailable. It
        /// dereferences every reading, so it relies on them having been created during an earlier
        /// connection.
        /// </summary>
        private void UpdateSensorsToNotAvailable() {
            AirTemperature = new SensorReading<Measurement>( "AirTemperature", AirTemperature.ValueOf, (int)SensorStatus.NotAvailable, AirTemperature.Unit );
            AirPressure = new SensorReading<Measurement>( "AirPressure", AirPressure.ValueOf, (int)SensorStatus.NotAvailable, AirPressure.Unit );
            AirHumidity = new SensorReading<Measurement>( "AirHumidity", AirHumidity.ValueOf, (int)SensorStatus.NotAvailable, AirHumidity.Unit );
            MaterialTemperature1 = new SensorReading<Measurement>( "MaterialTemperature1", MaterialTemperature1.ValueOf, (int)SensorStatus.NotAvailable, MaterialTemperature1.Unit );
            MaterialTemperature2 = new SensorReading<Measurement>( "MaterialTemperature2", MaterialTemperature2.ValueOf, (int)SensorStatus.NotAvailable, MaterialTemperature2.Unit );
            MaterialTemperature3 = new SensorReading<Measurement>( "MaterialTemperature3", MaterialTemperature3.ValueOf, (int)SensorStatus.NotAvailable, MaterialTemperature3.Unit );
            PartialPressureOfWaterVapor = new SensorReading<Measurement>( "PartialPressureOfWaterVapor", PartialPressureOfWaterVapor.ValueOf, (int)SensorStatus.NotAvailable, PartialPressureOfWaterVapor.Unit );
        }
        #endregion
    }
}
