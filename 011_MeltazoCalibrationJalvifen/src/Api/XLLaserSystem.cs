/*
 * Wraps the current laser device and the optional weather station into one laser system that
 * streams readings, applies environmental compensation, manages measurement modes and channels,
 * and reports device information. The constructor subscribes to device-service, compensation and
 * event-aggregator notifications, then sets up the weather station before initialising the laser,
 * so that the first compensation pass can see the station's sensors. While the laser is connected,
 * a periodic timer raises LatestReadingUpdated and tries to clear some laser errors automatically.
 * Weather station sensor updates are pushed into the compensation policy service, whose
 * CompensationUpdated event then feeds the compensator. Trigger methods wrap device trigger tasks
 * in their own task completion sources. Dispose removes every subscription and stops the timer.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Threading.Tasks;
using System.Threading;
using System.Diagnostics.CodeAnalysis;
using Meltazo.Calibration.Compensation;
using Meltazo.Calibration.Devices.XL;
using Meltazo.Calibration.Devices.XC;
using Meltazo.Calibration.Jalvifen.Infrastructure;
using Meltazo.Calibration.Jalvifen.Models;
using Meltazo.Calibration.Jalvifen.Models.XL;
using Meltazo.Calibration.Jalvifen.Properties;
using Meltazo.Calibration.Jalvifen.Services;
using Microsoft.Practices.Prism.PubSubEvents;
using Meltazo.Calibration.Laser;
using Meltazo.Calibration.Sensors;

namespace Meltazo.Calibration.Jalvifen.Api
{
    /// <summary>
    /// Shared state is the current laser, the current weather station, the configuration and the
    /// compensator; both device-change handlers replace these in place, so any member may see a
    /// freshly swapped device.
    /// </summary>
    [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
    public class XLLaserSystem : IXLLaserSystem, ILaserSystem, IMultiDeviceInfoProvider, IDisposable
    {
        /// <summary>
        /// Drives TimeToPoll every UpdateInterval milliseconds once the laser is connected;
        /// UnhookLaserHandlers stops it.
        /// </summary>
        private readonly ITimer m_timer;
        /// <summary>
        /// Stays null until a connected laser has been initialised, so every compensation path
        /// checks it before use.
        /// </summary>
        private Compensator m_compensator;
        /// <summary>
        /// Starts as a linear configuration and holds the sample rate, lambda, optical factor,
        /// prefilters, sign, datum and preset used by streaming and triggers.
        /// </summary>
        private BaseLaserConfiguration m_configuration;
        private readonly IDeviceService<IXLDevice> m_laserService;
        private IXLDevice m_laser;
        private readonly IDeviceService<IXCDevice> m_weatherStationService;
        private IXCDevice m_weatherStation;
        private readonly IXL80TriggerFactory m_triggerFactory;
        private readonly IEventAggregator m_eventAggregator;
        private CompensationPolicyService m_compensationPolicyService;
        /// <summary>
        /// State counter for AutoClearErrors: 0 means no clear is pending, and other values count
        /// polls since the last clear; the trace is given in that method.
        /// </summary>
        private int m_clearErrorsPacketCount;
        private const int ClearErrorsRetryPeriod = 100;
        /// <summary>
        /// Once the counter reaches this value while a clearable error persists, AutoClearErrors
        /// resets the cycle so that it clears again.
        /// </summary>
        private int m_clearErrorsRetryCount = 2;
        /// <summary>
        /// Used as both the first delay and the repeat period of the polling timer, in
        /// milliseconds.
        /// </summary>
        private const int UpdateInterval = 50; // Time between latest reading updates, check for error free
        private string m_axisName;
        /// <summary>
        /// 0 while idle and 1 while TimeToPoll runs; it is only changed through Interlocked calls.
        /// </summary>
        private int m_polling;
        /// <summary>
        /// Cached result of the last average that had at least one valid material sensor; it is
        /// cleared when the weather station detaches.
        /// </summary>
        private double? m_lastValidAverageMaterialTemperature;
        private double m_coefficientOfThermalExpansion;
        /// <summary>
        /// Filled by UpdateSelectedChannels, but SelectedChannels reports only PrimaryChannel.
        /// </summary>
        private readonly List<ChannelInformation> m_selectedChannels = new List<ChannelInformation>();
        /// <summary>
        /// Rebuilt in place by PopulateChannels whenever the axis or the measurement mode changes.
        /// </summary>
        private readonly List<ChannelInformation> m_availableChannels = new List<ChannelInformation>();

        #region Events

        /// <summary>
        /// Each event starts with an empty handler, so it can be raised without a null check even
        /// when nobody subscribed.
        /// </summary>
        public event EventHandler<ConnectionStatusChangedEventArgs> ConnectionStatusChanged = (a, b) => { };
        public event EventHandler LatestReadingUpdated = (a, b) => { };
        public event EventHandler<WarningEventArgs> LowAccuracyOccurred = (a, b) => { };
        public event EventHandler ChannelsUpdated = (a, b) => { };
        public event EventHandler SelectedChannelsUpdated = (a, b) => { };

        #endregion

        /// <summary>
        /// Every dependency is checked for null before any subscription is made, so a bad argument
        /// throws before the instance is wired into shared services.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods")]
        public XLLaserSystem(IDeviceService<IXLDevice> laserService, IDeviceService<IXCDevice> weatherStationService, ITimer timer, IEventAggregator eventAggregator, IXL80TriggerFactory triggerFactory, CompensationPolicyService compensationPolicyService)
        {
            Guard.ArgumentNotNull(laserService, "laserService");
            Guard.ArgumentNotNull(weatherStationService, "weatherStationService");
            Guard.ArgumentNotNull(timer, "timer");
            Guard.ArgumentNotNull(eventAggregator, "eventAggregator");
            Guard.ArgumentNotNull(triggerFactory, "triggerFactory");
            Guard.ArgumentNotNull(compensationPolicyService, "compensationPolicyService");

            m_triggerFactory = triggerFactory;
            m_eventAggregator = eventAggregator;
            m_timer = timer;

            m_laserService = laserService;

            m_configuration = new LinearConfiguration();
            m_compensationPolicyService = compensationPolicyService;

            // Axis changes from the aggregator rebuild the channel list through HandleAxisChanged.
            eventAggregator.GetEvent<UpdateChannelsEvent>().Subscribe(HandleAxisChanged);

            m_laserService.CurrentChanged += CurrentLaserChanged;

            eventAggregator.GetEvent<AngularOpticalFactorChangedEvent>().Subscribe(HandleAngularOpticalFactorChanged);

            // InitializeLinearLaser reads Current again; both reads assume the laser service has a
            // current device, because m_laser is dereferenced without a null check.
            m_laser = m_laserService.Current;

            m_weatherStationService = weatherStationService;
            m_weatherStationService.CurrentChanged += CurrentWeatherStationChanged;

            m_compensationPolicyService.CompensationUpdated += CompensationUpdated;

            // The station is set up first so that UpdateCompensation inside InitializeLinearLaser
            // can choose full or lite air compensation from its sensors.
            SetUpWeatherStation();
            // This gives the channel list a default X axis before any UpdateChannelsEvent arrives.
            HandleAxisChanged("X");
            InitializeLinearLaser();
            // This runs after InitializeLinearLaser because that method may replace m_laser, and
            // the handler must be attached to the final device.
            HookupLaserHandlers();
        }

        /// <summary>
        /// Before the compensator exists, updates are ignored; UpdateCompensation applies the
        /// current effective values once the laser connects.
        /// </summary>
        private void CompensationUpdated(object sender, CompensationUpdatedEventArgs e)
        {
            if (m_compensator != null)
            {
                // Any of the three air inputs changing causes a recomputation from all effective
                // air values, not just the one that changed.
                if (e.CompensationType == "AirTemperature" || e.CompensationType == "AirPressure" || e.CompensationType == "PartialPressureOfWaterVapor")
                {
                    double airTemperature = m_compensationPolicyService.EffectiveAirTemperature;
                    double airPressure = m_compensationPolicyService.EffectiveAirPressure;
                    // Full and lite compensation exclude each other: full compensation needs the
                    // vapour sensor out of error, while lite needs it at FactorySetDefault, which
                    // IsInErrorStatus counts as an error. If neither applies, the previous air
                    // compensation stays in place.
                    if (IsValidForCompensation())
                    {
                        double H2O = m_compensationPolicyService.EffectivePartialPressureOfWaterVapor;
                        m_compensator.UpdateAirCompensation(airTemperature, airPressure, H2O);
                    }
                    else if (IsValidForLiteCompensation())
                    {
                        m_compensator.UpdateAirCompensationLite(airTemperature, airPressure);
                    }
                }
                else if (e.CompensationType == "MaterialTemperature")
                {
                    // This uses the coefficient most recently set through
                    // CoefficientOfThermalExpansion.
                    m_compensator.UpdateMaterialExpansionFactor(m_compensationPolicyService.EffectiveMaterialTemperature, m_coefficientOfThermalExpansion);
                }
            }
        }

        private void HandleAngularOpticalFactorChanged(EventArgs obj)
        {
            // The angular optical factor matters only while angular mode is active;
            // ChangeMeasurementMode reads the setting again whenever angular mode is entered.
            if (this.MeasurementMode == MeasurementMode.Angular)
            {
                UpdateAngularOptics();
            }
        }

        /// <summary>
        /// Stores the axis so that ChangeMeasurementMode can rebuild channels for it later; the
        /// channel rebuild also resets PrimaryChannel.
        /// </summary>
        public void HandleAxisChanged(string axis)
        {
            m_axisName = axis;
            this.PopulateChannels(axis);
        }

        /// <summary>
        /// Also called on every laser swap. If the laser is not connected, only the connection
        /// status is raised, the timer stays stopped, and the previous compensator and serial
        /// number are kept.
        /// </summary>
        private void InitializeLinearLaser()
        {
            m_laser = m_laserService.Current;
            if (m_laser.ConnectionStatus == ConnectionStatus.Connected)
            {
                // Triggers read the sample rate from the configuration, so it must be copied from
                // the device before any trigger is created.
                m_configuration.SampleRate = m_laser.SampleRate;
                Edlen edlen = new Edlen(m_laser.VacuumLambda);
                // The configuration gets the Edlen-derived NtpLambda, while the compensator below
                // is built from the raw vacuum wavelength.
                m_configuration.Lambda = edlen.NtpLambda;
                m_laser.StartStreaming(m_configuration.PreFilters);
                // A new compensator is created for each connected laser, so compensation must be
                // applied again straight after.
                m_compensator = new Compensator(m_configuration, m_laser.VacuumLambda);

                UpdateCompensation();

                StartLatestReadingUpdatedTimer();

                // Subscribers get one reading right away instead of waiting for the first timer
                // tick.
                OnLatestReadingUpdated();
                this.SerialNumber = m_laser.SerialNumber;
            }
            
            // This is raised whether or not the laser connected, so listeners always learn the
            // state of a newly selected device.
            OnConnectionStatusChanged(this.ConnectionStatus);
        }

        private void StartLatestReadingUpdatedTimer()
        {
            m_timer.Start(TimeToPoll, null, UpdateInterval, UpdateInterval);
        }

        /// <summary>
        /// This is the timer callback, so it may run on a timer thread rather than the caller's.
        /// </summary>
        private void TimeToPoll(object state)
        {
            // Don't overlap polling functions if someone is late
            if (Interlocked.CompareExchange(ref m_polling, 1, 0) == 1)
            {
                return;
            }

            // The finally block puts the flag back even if a handler or AutoClearErrors throws;
            // otherwise every later tick would return early.
            try
            {
                OnLatestReadingUpdated();
                // This runs after the reading event, so the error state it checks is the state at
                // the end of the same tick.
                AutoClearErrors();
            }
            finally
            {
                Interlocked.Exchange(ref m_polling, 0);
            }
        }

        #region Laser Handling

        /// <summary>
        /// Handlers are moved in the order unhook, reinitialise, hook, so the old device stops
        /// reporting and the timer stops before m_laser is replaced.
        /// </summary>
        private void CurrentLaserChanged(object sender, EventArgs e)
        {
            UnhookLaserHandlers();
            InitializeLinearLaser();
            HookupLaserHandlers();
        }

        #endregion

        #region Weather Station Handling

        /// <summary>
        /// Detaches from the old station before taking the new one, then pushes the new station's
        /// current values into the policy service so that compensation does not wait for the next
        /// sensor event.
        /// </summary>
        private void CurrentWeatherStationChanged(object sender, EventArgs e)
        {
            TearDownWeatherStation();
            SetUpWeatherStation();

            if (m_weatherStation != null)
            {
                // Only valid readings are copied; an invalid sensor keeps the policy service's
                // previous actual value.
                if (m_weatherStation.AirPressure.Valid)
                {
                    m_compensationPolicyService.ActualAirPressure = m_weatherStation.AirPressure.ValueOf;
                }
                if (m_weatherStation.AirTemperature.Valid)
                {
                    m_compensationPolicyService.ActualAirTemperature = m_weatherStation.AirTemperature.ValueOf;
                }
                if (m_weatherStation.PartialPressureOfWaterVapor.Valid)
                {
                    m_compensationPolicyService.ActualPartialPressureOfWaterVapor = m_weatherStation.PartialPressureOfWaterVapor.ValueOf;
                }
                // This goes through the cached average, so a new station with no valid material
                // sensors inherits the last valid average or 20.0.
                double averageMaterialTemperature = CalculateAverageMaterialTemperature();
                if (!double.IsNaN(averageMaterialTemperature))
                {
                    m_compensationPolicyService.ActualMaterialTemperature = averageMaterialTemperature;
                }
                
                // Full recomputation is needed because the station change also changes which of
                // full or lite compensation is allowed.
                UpdateCompensation();
            }
        }

        /// <summary>
        /// A null station is allowed; every user of m_weatherStation checks for it, except the
        /// handlers attached here.
        /// </summary>
        private void SetUpWeatherStation()
        {
            m_weatherStation = m_weatherStationService.Current;
            if (m_weatherStation != null)
            {
                m_weatherStation.ConnectionStatusChanged += m_weatherStation_ConnectionChanged;
                m_weatherStation.SensorUpdated += m_weatherStation_SensorUpdated;
            }
        }

        /// <summary>
        /// m_weatherStation keeps pointing at the old station afterwards; callers reassign it right
        /// away through SetUpWeatherStation.
        /// </summary>
        private void TearDownWeatherStation()
        {
            if (m_weatherStation != null)
            {
                m_weatherStation.ConnectionStatusChanged -= m_weatherStation_ConnectionChanged;
                m_weatherStation.SensorUpdated -= m_weatherStation_SensorUpdated;
            }
        }

        /// <summary>
        /// Unlike CompensationUpdated, this updates the material and air terms together, and it
        /// skips the material term when the effective material temperature is NaN.
        /// </summary>
        private void UpdateCompensation()
        {
            if (m_compensator != null && !double.IsNaN(m_compensationPolicyService.EffectiveMaterialTemperature))
            {
                m_compensator.UpdateMaterialExpansionFactor(m_compensationPolicyService.EffectiveMaterialTemperature, m_coefficientOfThermalExpansion);
            }

            double airTemperature = m_compensationPolicyService.EffectiveAirTemperature;
            double airPressure = m_compensationPolicyService.EffectiveAirPressure;
            // When m_compensator is null, both checks return false, so the air calls below are
            // never reached without a compensator.
            if (IsValidForCompensation())
            {
                double H2O = m_compensationPolicyService.EffectivePartialPressureOfWaterVapor;
                m_compensator.UpdateAirCompensation(airTemperature, airPressure, H2O);
            }
            else if (IsValidForLiteCompensation())
            {
                m_compensator.UpdateAirCompensationLite(airTemperature, airPressure);
            }
        }

        /// <summary>
        /// True only for a station whose air temperature and pressure sensors work while both the
        /// vapour and humidity sensors report FactorySetDefault, meaning a station that measures no
        /// moisture.
        /// </summary>
        private bool IsValidForLiteCompensation()
        {
            if (m_compensator == null)
            {
                return false;
            }
            if (m_weatherStation == null)
            {
                return false;
            }
            if (IsInErrorStatus(m_weatherStation.AirTemperature))
            {
                return false;
            }
            if (IsInErrorStatus(m_weatherStation.AirPressure))
            {
                return false;
            }
            // Both sensors must be at FactorySetDefault; a station with only one of them defaulted
            // gets neither full nor lite compensation.
            if ((m_weatherStation.PartialPressureOfWaterVapor.SensorStatus == SensorStatus.FactorySetDefault) &&
                (m_weatherStation.AirHumidity.SensorStatus == SensorStatus.FactorySetDefault))
            {
                return true;
            }
            return false;
        }

        /// <summary>
        /// Requires a compensator, a station, and working air temperature, pressure and vapour
        /// sensors; humidity is not checked here.
        /// </summary>
        private bool IsValidForCompensation()
        {
            if (m_compensator == null)
            {
                return false;
            }
            if (m_weatherStation == null)
            {
                return false;
            }
            if (IsInErrorStatus(m_weatherStation.AirTemperature))
            {
                return false;
            }
            if (IsInErrorStatus(m_weatherStation.AirPressure))
            {
                return false;
            }
            if (IsInErrorStatus(m_weatherStation.PartialPressureOfWaterVapor))
            {
                return false;
            }

            return true;
        }

        /// <summary>
        /// FactorySetDefault counts as an error alongside lost or uninitialised sensors, so
        /// defaulted sensors are also left out of ConnectedSensors.
        /// </summary>
        private static bool IsInErrorStatus(SensorReading reading)
        {
            return reading.SensorStatus == SensorStatus.CommunicationLost ||
                   reading.SensorStatus == SensorStatus.Uninitialized ||
                   reading.SensorStatus == SensorStatus.FactorySetDefault;
        }

        private void m_weatherStation_SensorUpdated(object sender, SensorUpdatedEventArgs e)
        {
            // A bad reading raises a warning but is still forwarded below, so the policy service
            // decides how to treat it.
            if (e.Reading.SensorStatus != SensorStatus.Ok)//Alert user if weather station is not working
            {
                string msg = string.Format(CultureInfo.CurrentCulture, Resources.Warning_SensorErrorDetected, m_weatherStation.Model, e.Reading.SensorStatus, e.SensorName);
                LowAccuracyOccurred(this, new WarningEventArgs(msg, e.SensorName));
            }

            if (e.SensorName == "AirPressure")
            {
                m_compensationPolicyService.ActualAirPressure = e.Reading.ValueOf;
            }
            else if (e.SensorName == "PartialPressureOfWaterVapor")
            {
                m_compensationPolicyService.ActualPartialPressureOfWaterVapor = e.Reading.ValueOf;
            }
            else if (e.SensorName == "MaterialTemperature1" || e.SensorName == "MaterialTemperature2" || e.SensorName == "MaterialTemperature3" || e.SensorName == "MaterialTemperature")
            {
                if (m_weatherStation != null)
                {
                    double averageMaterialTemperature = CalculateAverageMaterialTemperature();
                    if (!double.IsNaN(averageMaterialTemperature))
                    {
                        m_compensationPolicyService.ActualMaterialTemperature = averageMaterialTemperature;
                    }
                }
            }
            else if (e.SensorName == "AirTemperature")
            {
                m_compensationPolicyService.ActualAirTemperature = e.Reading.ValueOf;
            }
        }

        /// <summary>
        /// Averages only the valid material sensors. For example, with sensor 1 at 20.4, sensor 2
        /// invalid and sensor 3 at 21.0, the total is 41.4 over 2 values, giving 20.7, which is
        /// also cached. Dereferences m_weatherStation, so callers check it first.
        /// </summary>
        private double CalculateAverageMaterialTemperature()
        {
            double runningTotal = 0;
            int numValues = 0;
            // The early return guarantees that numValues is at least 1 when the division below
            // runs.
            if (!(m_weatherStation.MaterialTemperature1.Valid
                  || m_weatherStation.MaterialTemperature2.Valid
                  || m_weatherStation.MaterialTemperature3.Valid))
            {
                if (m_lastValidAverageMaterialTemperature.HasValue)
                {
                    return m_lastValidAverageMaterialTemperature.Value;
                }
                return 20.0;//make assumption that reading is at room teamp
            }

            if (m_weatherStation.MaterialTemperature1.Valid)
            {
                runningTotal += m_weatherStation.MaterialTemperature1.ValueOf;
                numValues++;
            }
            if (m_weatherStation.MaterialTemperature2.Valid)
            {
                runningTotal += m_weatherStation.MaterialTemperature2.ValueOf;
                numValues++;
            }
            if (m_weatherStation.MaterialTemperature3.Valid)
            {
                runningTotal += m_weatherStation.MaterialTemperature3.ValueOf;
                numValues++;
            }

            m_lastValidAverageMaterialTemperature = runningTotal / numValues;
            return m_lastValidAverageMaterialTemperature.Value;
        }

        private void m_weatherStation_ConnectionChanged(object sender, ConnectionStatusChangedEventArgs e)
        {
            // Only Detached gets a warning here; other connection states pass silently.
            if (e.ConnectionStatus == ConnectionStatus.Detached)
            {
                LowAccuracyOccurred(this, new WarningEventArgs(string.Format(CultureInfo.CurrentCulture, Resources.Warning_WeatherStationDetached, m_weatherStation.Model), m_weatherStation.Model));
                // Dropping the cache means the average falls back to 20.0 until valid material
                // readings arrive again.
                m_lastValidAverageMaterialTemperature = null;
            }
        }

        #endregion Weather Station Handling

        #region Events

        private void HookupLaserHandlers()
        {
            m_laser.ConnectionStatusChanged += XL80ConnectionStatusChanged;
        }

        /// <summary>
        /// Forwards the laser's own connection changes to this system's subscribers with the same
        /// status.
        /// </summary>
        private void XL80ConnectionStatusChanged(object sender, ConnectionStatusChangedEventArgs e)
        {
            OnConnectionStatusChanged(e.ConnectionStatus);
        }

        private void OnLatestReadingUpdated()
        {
            LatestReadingUpdated(this, EventArgs.Empty);
        }

        private void OnConnectionStatusChanged(ConnectionStatus status)
        {
            ConnectionStatusChanged(this, new ConnectionStatusChangedEventArgs(status));
        }

        /// <summary>
        /// The timer stops whenever the handlers are removed, so polling resumes only if
        /// InitializeLinearLaser finds the new laser connected.
        /// </summary>
        private void UnhookLaserHandlers()
        {
            m_timer.Stop();
            m_laser.ConnectionStatusChanged -= XL80ConnectionStatusChanged;
        }

        #endregion

        #region IXL Implementation

        public double CoefficientOfThermalExpansion
        {
            get { return m_coefficientOfThermalExpansion; }
            set
            {
                // Changing the coefficient rescales material compensation at once instead of
                // waiting for the next material temperature update.
                m_coefficientOfThermalExpansion = value;
                UpdateCompensation();
            }
        }

        public double AveragingPeriod
        {
            get
            {
                // Reads tolerate a missing configuration, but the setter does not check it.
                return m_configuration == null
                ? 0.0
                : m_configuration.AveragingPeriod;
            }
            set
            {
                m_configuration.AveragingPeriod = value;
            }
        }

        public LaserErrorStatus LaserErrorStatus
        {
            get
            {
                // Each read queries the laser, so the properties that test several flags read the
                // device several times.
                var laserErrorStatus = m_laser.LaserErrorStatus;
                if (laserErrorStatus == LaserErrorStatus.Unavailable)
                {
                    return LaserErrorStatus.Unavailable;
                }

                return laserErrorStatus;
            }
        }

        public int SignalStrength
        {
            get
            {
                return m_laser.SignalStrength;
            }
        }

        public double LatestReading
        {
            get
            {
                return m_laser.LatestReading;
            }
        }

        /// <summary>
        /// Stricter than IsReady: it also rejects a reading that needs homing (CalculationRequired)
        /// or whose signal measurement is Unavailable.
        /// </summary>
        public bool IsLatestReadingValid
        {
            get
            {
                // Any error metrics present
                if ((LaserErrorStatus & (LaserErrorStatus.SignalOverload | LaserErrorStatus.RateError | LaserErrorStatus.SignalTooLow | LaserErrorStatus.PacketFrequencyNonOne | LaserErrorStatus.PowerFailureError)) != 0)
                {
                    return false;
                }

                // Not homed
                if (LaserErrorStatus.HasFlag(LaserErrorStatus.CalculationRequired))
                {
                    return false;
                }

                // Signal measurement unavailable
                if (LaserErrorStatus.HasFlag(LaserErrorStatus.Unavailable))
                {
                    return false;
                }

                // No communication with the laser
                if (ConnectionStatus != ConnectionStatus.Connected)
                {
                    return false;
                }

                return true;
            }
        }

        /// <summary>
        /// The XL80 is ready if it is connected and not currently showing errors.
        /// </summary>
        public bool IsReady
        {
            get
            {
                if (ConnectionStatus != ConnectionStatus.Connected)
                {
                    return false;
                }

                // Any one of the five error flags makes the system not ready; all other flags,
                // including CalculationRequired, are ignored.
                return (LaserErrorStatus & (LaserErrorStatus.PacketFrequencyNonOne | LaserErrorStatus.PowerFailureError | LaserErrorStatus.RateError |
                            LaserErrorStatus.SignalOverload | LaserErrorStatus.SignalTooLow)) == 0;
            }
        }

        /// <summary>
        /// Changed only through ChangeMeasurementMode; PopulateChannels reads it to decide the
        /// channel names and units.
        /// </summary>
        public MeasurementMode MeasurementMode { get; private set; }

        /// <summary>
        /// The measurement modes supported by the XL80
        /// </summary>
        public IEnumerable<MeasurementMode> SupportedMeasurementModes
        {
            get
            {
                // A new list is built on each read, so callers may change it without affecting
                // this class.
                return new List<MeasurementMode>()
                {
                    MeasurementMode.Linear,
                    MeasurementMode.Angular,
                    MeasurementMode.StraightnessLong,
                    MeasurementMode.StraightnessShort
                };
            }
        }

        /// <summary>
        /// Change measurement mode
        /// </summary>
        /// <param name="mode">Measurement mode</param>
        public void ChangeMeasurementMode(MeasurementMode mode)
        {
            // Selecting the current mode again leaves streaming and channels untouched.
            if (MeasurementMode == mode)
            {
                return;
            }

            // Streaming stops before the optical factor changes and restarts after, so the new
            // factor and its prefilters take effect together.
            m_laser.StopStreaming();

            // Set the measurement mode & stop the laser streaming so that we can reprogram the optical factor & push out a new latency FIR
            switch (mode)
            {
                case MeasurementMode.Linear:
                    {
                        m_configuration.OpticalFactor = 1.0;
                        break;
                    }
                case MeasurementMode.Angular:
                    {
                        // The angular factor depends on the AngularOptics setting, with the same
                        // two values used by UpdateAngularOptics.
                        if (Settings.Default.AngularOptics == "HP")
                        {
                            m_configuration.OpticalFactor = 30.665440049064703;
                        }
                        else
                        {
                            m_configuration.OpticalFactor = 33.333333333333336;
                        }
                        break;
                    }
                case MeasurementMode.StraightnessShort:
                    {
                        m_configuration.OpticalFactor = 44.4641;
                        break;
                    }
                case MeasurementMode.StraightnessLong:
                    {
                        m_configuration.OpticalFactor = 444.536;
                        break;
                    }
                default:
                    {
                        // Any mode not listed throws after streaming has already been stopped.
                        throw new NotSupportedException();
                    }
            }

            this.MeasurementMode = mode;
            // Channels are rebuilt after the mode is stored because PopulateChannels picks names
            // by mode; for example, angular on X gives XRY and XRZ.
            PopulateChannels(m_axisName);
            m_laser.StartStreaming(m_configuration.PreFilters);
            OnLatestReadingUpdated();
        }

        /// <summary>
        /// Same stop, set and restart sequence as the angular branch of ChangeMeasurementMode, used
        /// when the optics setting changes while angular mode is active.
        /// </summary>
        private void UpdateAngularOptics()
        {
            m_laser.StopStreaming();

            if (Settings.Default.AngularOptics == "HP")
            {
                m_configuration.OpticalFactor = 30.665440049064703;
            }
            else
            {
                m_configuration.OpticalFactor = 33.333333333333336;
            }

            m_laser.StartStreaming(m_configuration.PreFilters);
            OnLatestReadingUpdated();
        }

        /// <summary>
        /// Clear laser errors
        /// </summary>
        public void ClearErrors()
        {
            m_laser.ClearErrors();
        }

        /// <summary>
        /// Toggle the sign
        /// </summary>
        public void ToggleSign()
        {
            // The change lives in the configuration, so it survives a laser swap but not the
            // configuration being replaced.
            m_configuration.ToggleSign();
        }

        /// <summary>
        /// Datum the current reading
        /// </summary>
        public void Datum()
        {
            m_configuration.Datum();
            // AutoClearErrors sets this back to false when it clears laser errors, so the flag
            // reports whether a datum has been taken since the last automatic clear.
            this.IsDatumed = true;
        }

        public bool IsDatumed { get; private set; }

        #endregion

        public ConnectionStatus ConnectionStatus
        {
            get
            {
                return m_laser.ConnectionStatus;
            }
        }

        /// <summary>
        /// Set by InitializeLinearLaser only when the laser is connected; otherwise it keeps its
        /// previous value.
        /// </summary>
        public string SerialNumber
        {
            get;
            set;
        }

        /// <summary>
        /// Set a zero target to a non-zero value.
        /// </summary>
        /// <param name="preset">The pre-set distance.</param>
        public void ApplyPreset(double preset)
        {
            m_configuration.ApplyPreset(preset);
        }

        public void AdjustPreset(double presetDelta)
        {
            m_configuration.AdjustPreset(presetDelta);
        }

        /// <summary>
        /// Trace while a clearable error persists: the counter is 0, the exchange to 1 succeeds,
        /// errors are cleared and the increment makes it 2. On the next tick, 2 reaches the retry
        /// count, so it is set to -1 and incremented to 0. The tick after that clears again. Clears
        /// therefore happen on every second poll until the error goes away, and then the counter
        /// goes back to 0.
        /// </summary>
        private void AutoClearErrors()
        {
            if (!HasClearableError(LaserErrorStatus))
            {
                Interlocked.Exchange(ref m_clearErrorsPacketCount, 0);
                return;
            }

            // The exchange makes only one caller perform the clear, even if two callers raced.
            if (Interlocked.CompareExchange(ref m_clearErrorsPacketCount, 1, 0) == 0)
            {
                this.IsDatumed = false;
                ClearErrors();
            }
            else if (m_clearErrorsPacketCount >= m_clearErrorsRetryCount)
            {
                Interlocked.Exchange(ref m_clearErrorsPacketCount, -1); // Wait for errors to clear up
            }

            Interlocked.Increment(ref m_clearErrorsPacketCount);
        }

        /// <summary>
        /// Only overloads or rate errors with a signal strength above 18 are cleared; a low signal
        /// is never cleared automatically.
        /// </summary>
        private bool HasClearableError(LaserErrorStatus status)
        {
            // Must be a signal overload or rate error, and not a signal too low
            if (status.HasFlag(LaserErrorStatus.SignalTooLow))
            {
                return false;
            }

            return (status.HasFlag(LaserErrorStatus.SignalOverload) || status.HasFlag(LaserErrorStatus.RateError))
                   && SignalStrength > 18;
        }

        /// <summary>
        /// Perform a single trigger to the XL80
        /// </summary>
        /// <param name="target">Target value to use in trigger calculation</param>
        /// <param name="settings">The settings to use in the trigger calculation</param>
        /// <returns>XL80 Reading</returns>
        public Task<LaserReading> TriggerAsync(double target, TriggerSettings settings)
        {
            // Passes no cancellation and no progress reporter.
            return TriggerAsync(target, settings, CancellationToken.None, null);
        }

        /// <summary>
        /// Perform a single trigger to the XL80
        /// </summary>
        /// <param name="target">Target value to use in trigger calculation</param>
        /// <param name="settings">The settings to use in the trigger calculation</param>
        /// <param name="token">The cancellation token.</param>
        /// <returns>
        /// XL80 Reading
        /// </returns>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "1" )]
        public Task<LaserReading> TriggerAsync(double target, TriggerSettings settings, CancellationToken token, IProgress<double> progress)
        {
            Guard.ArgumentNotNull(settings, "settings");

            // The trigger uses the sample rate stored by InitializeLinearLaser, so it reflects the
            // last connected laser.
            var trigger = m_triggerFactory.Create(settings, m_configuration.SampleRate, target, progress);
            TaskCompletionSource<LaserReading> tcs = new TaskCompletionSource<LaserReading>();
            var triggerReading = m_laser.TriggerAsync(trigger, token);
            triggerReading.ContinueWith(x =>
            {
                // Error status and signal strength are read when the trigger completes, not when
                // it was requested.
                var result = new LaserReading(x.Result, LaserErrorStatus, SignalStrength);
                tcs.SetResult(result);
            }, TaskContinuationOptions.OnlyOnRanToCompletion);

            // Exactly one of the three continuations runs. The fault path removes the
            // AggregateException wrapper so awaiting callers see the device's original exception.
            triggerReading.ContinueWith(x => tcs.SetException(x.Exception.InnerException), TaskContinuationOptions.OnlyOnFaulted);
            triggerReading.ContinueWith(x => tcs.TrySetCanceled(), TaskContinuationOptions.OnlyOnCanceled);

            return tcs.Task;
        }

        public Task DetectOverrunAsync(double target, double overrun, ApproachDirectionKind direction, CancellationToken token)
        {
            var trigger = new OverrunDetectionTrigger(target, overrun, direction);
            TaskCompletionSource<object> tcs = new TaskCompletionSource<object>();
            var triggerReading = m_laser.TriggerAsync(trigger, token);
            // Only completion matters here; the device result is discarded and the task completes
            // with null.
            triggerReading.ContinueWith(x => tcs.SetResult(null), TaskContinuationOptions.OnlyOnRanToCompletion);
            triggerReading.ContinueWith(x => tcs.SetException(x.Exception.InnerException), TaskContinuationOptions.OnlyOnFaulted);
            triggerReading.ContinueWith(x => tcs.TrySetCanceled(), TaskContinuationOptions.OnlyOnCanceled);
            return tcs.Task;
        }

        public Task<int> DetectSignAsync(double firstTarget, double threshold, CancellationToken token)
        {
            var trigger = new SignDetectionTrigger(firstTarget, threshold);
            TaskCompletionSource<int> tcs = new TaskCompletionSource<int>();
            var triggerReading = m_laser.TriggerAsync(trigger, token);
            // Math.Sign reduces the device result to -1, 0 or 1.
            triggerReading.ContinueWith(x => tcs.SetResult(Math.Sign(x.Result)), TaskContinuationOptions.OnlyOnRanToCompletion);
            triggerReading.ContinueWith(x => tcs.SetException(x.Exception.InnerException), TaskContinuationOptions.OnlyOnFaulted);
            triggerReading.ContinueWith(x => tcs.TrySetCanceled(), TaskContinuationOptions.OnlyOnCanceled);
            return tcs.Task;
        }

        public ChannelInformation PrimaryChannel { get; set; }

        public IEnumerable<ChannelInformation> SelectedChannels
        {
            get
            {
                // Always a one-element list holding PrimaryChannel, built new on each read.
                return new List<ChannelInformation>() { this.PrimaryChannel };
            }
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public void UpdateSelectedChannels(IEnumerable<string> channelNames)
        {
            Guard.ArgumentNotNull(channelNames, "channelNames");
            // The list is cleared first, so the names passed in replace the earlier selection
            // completely; a repeated name is added twice.
            m_selectedChannels.Clear();

            foreach (string channelName in channelNames)
            {
                // First throws InvalidOperationException when a name is not in the current
                // available channels, before the event is raised.
                m_selectedChannels.Add(m_availableChannels.First(x => x.ChannelName == channelName));
            }

            this.SelectedChannelsUpdated(this, EventArgs.Empty);
        }

        public IEnumerable<ChannelInformation> AvailableChannels
        {
            get
            {
                return m_availableChannels;
            }
        }

        private void PopulateChannels(string axis)
        {
            // Each branch adds at least one channel, so PrimaryChannel is never null after this
            // runs.
            m_availableChannels.Clear();
            if (this.MeasurementMode == MeasurementMode.Angular)
            {
                // Any axis other than X or Y gets the Z channel names.
                if (axis == "X")
                {
                    m_availableChannels.Add(new ChannelInformation() { ChannelName = "XRY", Unit = "radians" });
                    m_availableChannels.Add(new ChannelInformation() { ChannelName = "XRZ", Unit = "radians" });
                }
                else if (axis == "Y")
                {
                    m_availableChannels.Add(new ChannelInformation() { ChannelName = "YRX", Unit = "radians" });
                    m_availableChannels.Add(new ChannelInformation() { ChannelName = "YRZ", Unit = "radians" });
                }
                else
                {
                    m_availableChannels.Add(new ChannelInformation() { ChannelName = "ZRX", Unit = "radians" });
                    m_availableChannels.Add(new ChannelInformation() { ChannelName = "ZRY", Unit = "radians" });
                }
            }
            else if (this.MeasurementMode == MeasurementMode.StraightnessShort || this.MeasurementMode == MeasurementMode.StraightnessLong)
            {
                if (axis == "X")
                {
                    m_availableChannels.Add(new ChannelInformation() { ChannelName = "XTY", Unit = "metres" });
                    m_availableChannels.Add(new ChannelInformation() { ChannelName = "XTZ", Unit = "metres" });
                }
                else if (axis == "Y")
                {
                    m_availableChannels.Add(new ChannelInformation() { ChannelName = "YTX", Unit = "metres" });
                    m_availableChannels.Add(new ChannelInformation() { ChannelName = "YTZ", Unit = "metres" });
                }
                else
                {
                    m_availableChannels.Add(new ChannelInformation() { ChannelName = "ZTX", Unit = "metres" });
                    m_availableChannels.Add(new ChannelInformation() { ChannelName = "ZTY", Unit = "metres" });
                }
            }
            else
            {
                // Linear mode has one channel named from the axis; for example, axis Y gives YTY
                // in metres.
                m_availableChannels.Add(new ChannelInformation() { ChannelName = axis + "T" + axis, Unit = "metres" });
            }
            this.PrimaryChannel = m_availableChannels.FirstOrDefault();
        }
        
        #region IMultiDeviceInfoProvider Members

        public string Manufacturer
        {
            get { return m_laser.Manufacturer; }
        }

        public string Model 
        { 
            get { return m_laser.Model; } 
        }

        public Version DeviceRelease 
        { 
            get { return m_laser.DeviceRelease; } 
        }

        public Version FirmwareVersion
        { 
            get { return m_laser.FirmwareVersion; } 
        }

        public Version PcbVersion 
        { 
            get { return m_laser.PcbVersion; } 
        }

        public Version FpgaVersion 
        { 
            get { return m_laser.FpgaVersion; } 
        }

        public DateTime CalibrationDate
        {
            get { return m_laser.CalibrationDate; }
        }

        public string CalibrationOrg
        {
            get { return m_laser.CalibrationOrg; }
        }

        public string CertificateNumber
        {
            get { return m_laser.CertificateNumber; }
        }

        public IList<string> ConnectedSensors
        {
            get
            {
                return InternalGetConnectedSensors();
            }
        }

        /// <summary>
        /// Lists the names of station sensors that are not in error status, in a fixed order; the
        /// list is empty when there is no station.
        /// </summary>
        private IList<string> InternalGetConnectedSensors()
        {
            List<string> connected = new List<string>();
            if (m_weatherStation != null)
            {
                SensorReading reading = m_weatherStation.AirHumidity;
                if (!IsInErrorStatus(reading))
                {
                    connected.Add(reading.SensorName);
                }
                reading = m_weatherStation.AirPressure;
                if (!IsInErrorStatus(reading))
                {
                    connected.Add(reading.SensorName);
                }
                reading = m_weatherStation.AirTemperature;
                if (!IsInErrorStatus(reading))
                {
                    connected.Add(reading.SensorName);
                }
                reading = m_weatherStation.PartialPressureOfWaterVapor;
                if (!IsInErrorStatus(reading))
                {
                    connected.Add(reading.SensorName);
                }
                reading = m_weatherStation.MaterialTemperature1;
                if (!IsInErrorStatus(reading))
                {
                    connected.Add(reading.SensorName);
                }
                reading = m_weatherStation.MaterialTemperature2;
                if (!IsInErrorStatus(reading))
                {
                    connected.Add(reading.SensorName);
                }
                reading = m_weatherStation.MaterialTemperature3;
                if (!IsInErrorStatus(reading))
                {
                    connected.Add(reading.SensorName);
                }
            }
            return connected;
        }

        public IList<IDeviceInfoProvider> Devices
        {
            get
            {
                // The laser entry always comes first, followed by any weather station entries.
                List<IDeviceInfoProvider> devices = new List<IDeviceInfoProvider>
                {
                    GetLaserDeviceInfo()
                };

                // AddRange enumerates the iterator at once, so the station is read at the time
                // Devices is read.
                devices.AddRange(GetWeatherStationDeviceInfo());

                return devices;
            }
        }

        /// <summary>
        /// Calibration details are attached only when the laser reports a certificate number.
        /// </summary>
        private DeviceInfoProvider GetLaserDeviceInfo()
        {
            DeviceInfo deviceInfo = new DeviceInfo(m_laser.Model, m_laser.Manufacturer, m_laser.Model, m_laser.SerialNumber);
            if (!String.IsNullOrEmpty(m_laser.CertificateNumber))
            {
                CalibrationInfo calibrationInfo = new CalibrationInfo(m_laser.CalibrationDate, m_laser.CalibrationOrg, m_laser.CertificateNumber);
                return new DeviceInfoProvider(deviceInfo, calibrationInfo);
            }
            return new DeviceInfoProvider(deviceInfo);
        }

        private IEnumerable<DeviceInfoProvider> GetWeatherStationDeviceInfo()
        {
            // Yields nothing when there is no station or its model is empty.
            if (m_weatherStation != null && !string.IsNullOrEmpty(m_weatherStation.Model))
            {
                // Same moisture-less test as IsValidForLiteCompensation; such a station lists only
                // the first material sensor, while the other branch also lists material sensors 2
                // and 3.
                if ((m_weatherStation.PartialPressureOfWaterVapor.SensorStatus == SensorStatus.FactorySetDefault) &&
                    (m_weatherStation.AirHumidity.SensorStatus == SensorStatus.FactorySetDefault))
                {//xc80
                    DeviceInfo di = new DeviceInfo(m_weatherStation.Model, m_weatherStation.Manufacturer,
                        m_weatherStation.Model, m_weatherStation.SerialNumber);
                    if (!String.IsNullOrEmpty(m_weatherStation.CertificateNumber))
                    {
                        CalibrationInfo ci = new CalibrationInfo(m_weatherStation.CalibrationDate,
                            m_weatherStation.CalibrationOrg, m_weatherStation.CertificateNumber);
                        DeviceInfoProvider dip = new DeviceInfoProvider(di, ci);
                        yield return dip;
                    }
                    else
                    {
                        yield return new DeviceInfoProvider(di);
                    }

                    SensorDeviceInfo sdi = m_weatherStation.AirTemperatureDeviceInfo;
                    if (sdi != null)
                    {
                        yield return RecordSensorDeviceInfo(sdi, "AirTemperature");
                    }
                    sdi = m_weatherStation.AirPressureDeviceInfo;
                    if (sdi != null)
                    {
                        yield return RecordSensorDeviceInfo(sdi, "AirPressure");
                    }
                    sdi = m_weatherStation.MaterialTemperature1DeviceInfo;
                    if (sdi != null)
                    {
                        yield return RecordSensorDeviceInfo(sdi, "MaterialTemperature1");
                    }
                }
                else
                {//xc60
                    DeviceInfo di = new DeviceInfo(m_weatherStation.Model, m_weatherStation.Manufacturer,
                        m_weatherStation.Model, m_weatherStation.SerialNumber);
                    if (!String.IsNullOrEmpty(m_weatherStation.CertificateNumber))
                    {
                        CalibrationInfo ci = new CalibrationInfo(m_weatherStation.CalibrationDate,
                            m_weatherStation.CalibrationOrg, m_weatherStation.CertificateNumber);
                        DeviceInfoProvider dip = new DeviceInfoProvider(di, ci);
                        yield return dip;
                    }
                    else
                    {
                        yield return new DeviceInfoProvider(di);
                    }

                    SensorDeviceInfo sdi = m_weatherStation.AirTemperatureDeviceInfo;
                    if (sdi != null)
                    {
                        yield return RecordSensorDeviceInfo(sdi, "AirTemperature");
                    }
                    sdi = m_weatherStation.AirPressureDeviceInfo;
                    if (sdi != null)
                    {
                        yield return RecordSensorDeviceInfo(sdi, "AirPressure");
                    }
                    sdi = m_weatherStation.MaterialTemperature1DeviceInfo;
                    if (sdi != null)
                    {
                        yield return RecordSensorDeviceInfo(sdi, "MaterialTemperature1");
                    }
                    sdi = m_weatherStation.MaterialTemperature2DeviceInfo;
                    if (sdi != null)
                    {
                        yield return RecordSensorDeviceInfo(sdi, "MaterialTemperature2");
                    }
                    sdi = m_weatherStation.MaterialTemperature3DeviceInfo;
                    if (sdi != null)
                    {
                        yield return RecordSensorDeviceInfo(sdi, "MaterialTemperature3");
                    }
                }
            }
        }

        /// <summary>
        /// A sensor entry uses its sensor name as both model and name, a fixed manufacturer, and a
        /// certificate number generated from its own date and serial.
        /// </summary>
        private static DeviceInfoProvider RecordSensorDeviceInfo(SensorDeviceInfo sdi, string sensorName)
        {
            DeviceInfo deviceInfo = new DeviceInfo(sensorName, "Meltazo plc",
                sensorName, sdi.SerialNumber);
            CalibrationInfo calibrationInfo = new CalibrationInfo(
                sdi.CalibrationDate, "Meltazo plc",
                GenerateCertificateNumber(sdi.CalibrationDate, sdi.SerialNumber));

            return new DeviceInfoProvider(deviceInfo, calibrationInfo);
        }

        private static string GenerateCertificateNumber(DateTime calibrationDate, string serialNumber)
        {
            // Invariant culture keeps the digits and calendar fixed, so the result is the date in
            // yyyyMMdd form, then the serial number, then "00", joined by hyphens.
            string date = calibrationDate.ToString("yyyyMMdd", CultureInfo.InvariantCulture);
            return String.Format(CultureInfo.InvariantCulture, "{0}-{1}-00", date, serialNumber);
        }

        #endregion

        #region IDispose Members

        bool disposedValue;

        protected virtual void Dispose(bool disposing)
        {
            // The flag makes repeated Dispose calls do nothing after the first.
            if (!disposedValue)
            {
                if (disposing)
                {
                    m_laserService.CurrentChanged -= CurrentLaserChanged;
                    m_weatherStationService.CurrentChanged -= CurrentWeatherStationChanged;
                    m_compensationPolicyService.CompensationUpdated -= CompensationUpdated;
                    m_eventAggregator.GetEvent<UpdateChannelsEvent>().Unsubscribe(HandleAxisChanged);
                    m_eventAggregator.GetEvent<AngularOpticalFactorChangedEvent>().Unsubscribe(HandleAngularOpticalFactorChanged);
                    TearDownWeatherStation();
                    // This also stops the polling timer, so no LatestReadingUpdated events follow
                    // disposal.
                    UnhookLaserHandlers();
                }
                disposedValue = true;
            }
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        #endregion
    }
}
