using System;
using System.Linq;
using System.Runtime.InteropServices;
using System.Threading;
using System.Text;
using System.Diagnostics.CodeAnalysis;

using Meltazo.IO;
using Meltazo.Calibration.Compensation;
using Meltazo.Calibration.Sensors;
using Meltazo.Calibration.XLLaserSystem.Devices;

namespace Meltazo.Calibration.XLLaserSystem.DX10Sdk
{
    #region DX10Adaptor

    /// <summary>
    /// The DX10Adaptor implements the <see cref="IDX10Adaptor"/> interface. The DX10Adaptor's output is valid COM files
    /// which other COM compatible programming languages can use to control an XL80 or ML10 laser interferometer and collect
    /// measurements using XC80 and XE10 compensators.
    /// </summary>
    /// <remarks>
    /// It will attempt to detect and connect to any instruments connected, or by passing in a serial number it will connect to those instruments.
    /// If an instrument cannot be detected it will poll for the instrument until it finds it.
    /// Once connected and compensators are configured it will begin reading and will continue to do so until an instrument is disconnected, 
    /// the software crashes, or the instrument is turned off.
    /// </remarks>
    [ClassInterface(ClassInterfaceType.None)]
    [ComVisible(true)]
    [Guid("62DECDE0-7AB0-4dda-8DC0-300E3533E3EB")]
    [ComSourceInterfaces(typeof(IDX10AdaptorEvents))]
    public class ComDX10Adaptor: IDX10Adaptor, IDX10AdaptorEvents_Event, IDisposable
    {
        #region Constants private
        private const int InstrumentSampleRate = 50000;                 // kHz
        private const double LinearRetroOpticalFactor = 1.0;             
        private const double LinearPlaneOpticalFactor = 0.5;            
        private const double AngularOpticalFactor = 100.0/3.0;          
        private const double StraightnessShortFactor = 44.4641;            
        private const double StraightnessLongFactor = 443.536;             
        #endregion           
  
        #region Objects, Variables private
        /// <summary>
        /// Both wrapped devices are created by the constructor and disposed by Dispose(true).
        /// </summary>
        private ComXLLaser m_laser;
        private ComXCWeatherStation m_weatherStation;
        
        private bool disposed = false;
        /// <summary>
        /// Captured by ConnectLaser/ConnectWeatherStation; every event re-raised to COM clients is
        /// posted through it.
        /// </summary>
        private SynchronizationContext m_context;
        /// <summary>
        /// Guards only m_autoCompMode.
        /// </summary>
        private Object m_syncObject;
        private AutoCompensationModeKind m_autoCompMode;

        /// <summary>
        /// Latest wavelength, replaced as a whole object through Interlocked.Exchange so a reader
        /// sees either the old or the new value, never a mix.
        /// </summary>
        private Reading m_lambda;
        private double m_matCompFactor;

        /// <summary>
        /// Set only when a Connect call fails and polling is handed to the shared Connector;
        /// disposed with this object.
        /// </summary>
        private Connector m_connector;
        #endregion

        #region Constructor
        public ComDX10Adaptor()
        {
            m_laser = new ComXLLaser();
            m_weatherStation = new ComXCWeatherStation();

            m_laser.LaserReadingReceived += m_laser_LaserReadingReceived;
            m_laser.LaserStatusChanged += m_laser_LaserStatusChanged;

            m_weatherStation.WeatherStationStatusChanged += m_weatherStation_WeatherStationStatusChanged;
            m_weatherStation.WeatherStationUpdated += m_weatherStation_WeatherStationUpdated;

            m_syncObject = new Object();
            // Going through the property computes compensation at once; if the laser already
            // reports Angular mode, Full is refused with a COMException.
            AutoCompensationMode = AutoCompensationModeKind.Full;
        }
        #endregion

        #region Events
        /// <summary>
        /// Recomputes compensation first, so XC10Updated subscribers read a Lambda and
        /// MatCompFactor that already reflect the new readings.
        /// </summary>
        void m_weatherStation_WeatherStationUpdated(object sender, EventArgs e)
        {
            UpdateCompensation(AutoCompensationMode);
            m_context.Post(delegate
                {
                    IDX10AdaptorEvents_XC10UpdatedEventHandler handler = XC10Updated;
                    // The disposed check runs when the posted callback executes, so events queued
                    // before Dispose are dropped.
                    if (handler != null && !this.disposed)
                        handler(this);
                }, null);
        }

        void m_weatherStation_WeatherStationStatusChanged(object sender, WeatherStationStatusChangedEventArgs e)
        {
            OnXC10StatusChanged(e.Status);
        }

        void m_laser_LaserStatusChanged(object sender, LaserStatusChangedEventArgs e)
        {
            // When the laser stops responding, the wavelength is recomputed from the weather
            // station's cached air values before the status is forwarded.
            if ((e.Status & XLStatus.NotResponding) == XLStatus.NotResponding)
                InternalUpdateAirCompensation();
            OnXL10StatusChanged(e.Status);
        }

        void m_laser_LaserReadingReceived(object sender, EventArgs e)
        {
            m_context.Post(delegate
                {
                    IDX10AdaptorEvents_XL10UpdatedEventHandler handler = XL10Updated;
                    if (handler != null && !disposed)
                        handler(this);
                }, null);
        }
        #endregion

        #region Interface Events
        public event IDX10AdaptorEvents_XC10StatusChangedEventHandler XC10StatusChanged;
        public event IDX10AdaptorEvents_XL10StatusChangedEventHandler XL10StatusChanged;
        public event IDX10AdaptorEvents_XC10UpdatedEventHandler XC10Updated;
        public event IDX10AdaptorEvents_XL10UpdatedEventHandler XL10Updated;
        #endregion
        
        #region Implementing Interface IDX10Adaptor
        #region Properties
        /// <summary>
        /// Example: laser 123 and weather station 456 both connected gives "XL:123,XC:456". The
        /// comma appears only when both are connected, and nothing connected gives an empty string.
        /// </summary>
        public string ConnectionString
        {
            get
            {
                StringBuilder connectionString = new StringBuilder();
                
                if (m_laser.IsConnected)
                { 
                    connectionString.Append("XL:" + m_laser.SerialNumber);
                    if (m_weatherStation.IsConnected)
                        connectionString.Append(",");
                }
                if (m_weatherStation.IsConnected)
                    connectionString.Append("XC:" + m_weatherStation.SerialNumber);

                return connectionString.ToString();
            }
        }

        public AutoCompensationModeKind AutoCompensationMode
        {
            get { lock (m_syncObject) { return m_autoCompMode; } }
            // UpdateCompensation runs before the field is stored, so a mode that throws, such as
            // Full while in Angular mode, leaves the previous mode in place.
            set
            {
                AutoCompensationModeKind mode = value;

                UpdateCompensation(mode);
                lock (m_syncObject) { m_autoCompMode = mode; }
            }
        }

        /// <summary>
        /// Off changes nothing and leaves the last computed Lambda and factor as they were. Air
        /// refreshes only the wavelength. Full refreshes both, but is refused in Angular mode,
        /// where no material compensation applies.
        /// </summary>
        private void UpdateCompensation(AutoCompensationModeKind compMode)
        {
            AutoCompensationModeKind mode = compMode;

            switch (mode)
            {
                case AutoCompensationModeKind.Air:
                    InternalUpdateAirCompensation();
                    break;
                case AutoCompensationModeKind.Full:
                    if(this.MeasurementMode != MeasurementModeKind.Angular)
                    {
                        InternalUpdateAirCompensation();
                        InternalUpdateMaterialCompensation();
                        break;
                    }
                    else
                        throw new COMException(ComDX10AdaptorResources.ComInterop_CompNotSupported);
                case AutoCompensationModeKind.Off:
                    break;
                default:
                    throw new ArgumentException(ComDX10AdaptorResources.Arg_NotAValidCompensationMode, "compMode");
            }
        }

        public XCStatus XC10Status
        {
            get { return m_weatherStation.XC10Status; }
        }

        public string XC10Version
        {
            get { return m_weatherStation.XC10Version; }
        }


        public double ExpansionCoefficient
        {
            get { return m_laser.ExpansionCoefficient; }
            set
            {
                m_laser.ExpansionCoefficient = value;
                if (AutoCompensationMode == AutoCompensationModeKind.Full)
                    InternalUpdateMaterialCompensation();
            }
        }

        /// <summary>
        /// Throws if no wavelength has been computed or set yet.
        /// </summary>
        public double Lambda
        {
            get 
            {
                if(m_lambda == null)
                    throw new COMException(ComDX10AdaptorResources.ComInterop_LaserNotConnected);
                return m_lambda.ValueOf; 
            }
            set
            {
                // A manual wavelength is accepted only with auto compensation Off, because any
                // other mode would overwrite it on the next weather update.
                if (m_autoCompMode != AutoCompensationModeKind.Off)
                    throw new COMException(ComDX10AdaptorResources.ComInterop_AutoCompNotOff);
                Reading newLambda = new Reading(value);
                Interlocked.Exchange(ref m_lambda, newLambda);
            }
        }

        public XLStatus XL10Status
        {
            get { return m_laser.XL10Status; }
        }

        public string XL10Version
        {
            get { return m_laser.XL10Version; }
        }

        public double MatCompFactor
        {
            get { return m_matCompFactor; }
            // Refused in Angular mode and under Full. Under Air the factor can be set by hand,
            // because Air recomputes only the wavelength.
            set
            {
                if (m_laser.MeasurementMode == MeasurementModeKind.Angular)
                    throw new COMException(ComDX10AdaptorResources.ComInterop_NoAngularMatComp);
                if (m_autoCompMode == AutoCompensationModeKind.Full)
                    throw new COMException(ComDX10AdaptorResources.ComInterop_AutoCompFull);
                double newMatCompFactor = value;
                Interlocked.Exchange(ref m_matCompFactor, newMatCompFactor);
            }
        }

        public MeasurementModeKind MeasurementMode
        {
            get { return m_laser.MeasurementMode; }
            set
            {
                MeasurementModeKind mode = value;

                // Full is not allowed in Angular mode, so it is lowered to Air before the laser
                // switches mode.
                if (mode == MeasurementModeKind.Angular && m_autoCompMode == AutoCompensationModeKind.Full)
                    AutoCompensationMode = AutoCompensationModeKind.Air;
                
                m_laser.MeasurementMode = mode;
            }
        }

        public double OpticsFactor
        {
            get { return m_laser.OpticsFactor; }
            set { m_laser.OpticsFactor = value; }
        }

        public double SignalStrength
        {
            get { return m_laser.SignalStrength; }
        }

        #endregion

        #region Methods
        public void CancelPreheat()
        {
            m_laser.CancelPreheat();
        }

        public void ClearErrors()
        {
            m_laser.ClearErrors();
        }

        public void ClearTPIn()
        {
            m_laser.ClearTPIn();
        }
        
        public double GetAirTemp(out ComSensorStatus status)
        {
            return m_weatherStation.GetAirTemp(out status);
        }

        public double GetHumidity(out ComSensorStatus status)
        {
            return m_weatherStation.GetHumidity(out status);
        }

        public double GetLaserMeasurement(out CountStatus status)
        {
            return m_laser.GetLaserMeasurement(out status); 
        }

        public double GetMatTemp(Int16 index, out ComSensorStatus status)
        {
            return m_weatherStation.GetMatTemp(index, out status);
        }

        public double GetPressure(out ComSensorStatus status)
        {
            return m_weatherStation.GetPressure(out status);
        }

        public void Datum()
        {
            m_laser.Datum();
        }

        // shutdown any communications for a close application
        public void Disconnect()
        {
            m_laser.Disconnect();
            m_weatherStation.Disconnect();

            // Balances the OperationStarted from a successful Connect call on the captured
            // context.
            m_context.OperationCompleted();
        }

        public void ResetCompensation()
        {
            // Turning auto compensation Off first stops later weather updates from overwriting the
            // defaults applied next. These are the same values ComXCWeatherStation seeds its
            // sensors with.
            AutoCompensationMode = AutoCompensationModeKind.Off;
            InternalUpdateAirCompensation2(20.0, 101325.0, 50.0);
            InternalUpdateMaterialCompensation2(20.0);
        }

        public void ResetDataLink()
        {
            m_laser.ResetDataLink();
        }

        public void SetFastAveraging()
        {
            m_laser.SetFastAveraging();
        }

        public void SetSlowAveraging()
        {
            m_laser.SetSlowAveraging();
        }

        public void SetTPIn()
        {
            m_laser.SetTPIn();
        }

        public void ToggleAveraging()
        {
            m_laser.ToggleAveraging();
        }

        public void UpdateAirComp()
        {
            // A manual air update is allowed only with auto compensation Off; in Air or Full the
            // weather handler already does this.
            if (AutoCompensationMode != AutoCompensationModeKind.Off)
                throw new COMException(ComDX10AdaptorResources.ComInterop_UpdateAirComp);
            InternalUpdateAirCompensation();
        }

        public void UpdateAirComp2(double airTemp, double pressure, double humidity)
        {
            if (AutoCompensationMode != AutoCompensationModeKind.Off)
                throw new COMException(ComDX10AdaptorResources.ComInterop_UpdateAirComp);
            InternalUpdateAirCompensation2(airTemp, pressure, humidity);
        }

        public void UpdateMatComp()
        {
            // Allowed under Off and Air, because only Full recomputes the material factor
            // automatically.
            if (AutoCompensationMode == AutoCompensationModeKind.Full)
                throw new COMException(ComDX10AdaptorResources.ComInterop_UpdateMatComp);
            InternalUpdateMaterialCompensation();
        }

        public void UpdateMatComp2(double matTemp)
        {
            if (AutoCompensationMode == AutoCompensationModeKind.Full)
                throw new COMException(ComDX10AdaptorResources.ComInterop_UpdateMatComp);
            InternalUpdateMaterialCompensation2(matTemp);
        }
        #endregion

        #endregion

        #region ManualStartup
        public bool ConnectLaser(string serialNumber)
        {
           // Installs a default context if the calling thread has none, so posted events still
           // have somewhere to run.
           m_context = SynchronizationContext;
           if (m_laser.Connect(serialNumber))
           {
               m_context.OperationStarted();
               // Computes the wavelength as soon as the laser connects, using whatever air values
               // the weather station currently holds.
               InternalUpdateAirCompensation();
               return true;
           }
           else
           {
               // On failure the device is handed to the shared Connector to keep polling, and
               // false is returned at once rather than blocking.
               m_connector = Connector.Instance();
               m_connector.PollForConnection(m_laser, serialNumber);
               return false;
           }
        }

        public bool ConnectWeatherStation(string serialNumber)
        {
            m_context = SynchronizationContext;
            if (m_weatherStation.Connect(serialNumber))
            {
                m_context.OperationStarted();
                return true;
            }
            else
            {
                m_connector = Connector.Instance();
                m_connector.PollForConnection(m_weatherStation, serialNumber);
                return false;
            }
        }
        #endregion

        #region Dispose
        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);    
        }

        protected virtual void Dispose(Boolean disposing)
        {
            if (!this.disposed)
            {
                // Set before anything is released, so callbacks that are already posted see it and
                // raise nothing.
                disposed = true;
                if (disposing)
                {
                    // Release managed resources.
                    if (m_connector != null)
                        m_connector.Dispose();
                    m_laser.Dispose();
                    m_weatherStation.Dispose();
                }
            }
        }

        /// <summary>
        /// The finalizer path skips managed disposal, because the wrapped objects may already have
        /// been finalized.
        /// </summary>
        ~ComDX10Adaptor()
        {
            Dispose(false);
        }
        #endregion

        #region Internal functions
        /// <summary>
        /// Uses the weather station's cached values, which are the seeded defaults until real
        /// readings arrive.
        /// </summary>
        [ComVisible(false)]
        private void InternalUpdateAirCompensation()
        {
            InternalUpdateAirCompensation2(m_weatherStation.AirTemperature, m_weatherStation.AirPressure, m_weatherStation.AirHumidity);
        }

        [ComVisible(false)]
        private void InternalUpdateAirCompensation2(double airTemp, double airPressure, double airHumidity)
        {
            EnvironmentalRecord record = new EnvironmentalRecord();
            // Every value is tagged Ok whatever its source, including caller-supplied values from
            // UpdateAirComp2 and ResetCompensation.
            record.Add("AirTemperature", new SensorReading(airTemp, SensorStatus.Ok));
            record.Add("AirPressure", new SensorReading(airPressure, SensorStatus.Ok));
            // Relative humidity is turned into water-vapour partial pressure with the Edlén
            // relation, which needs the air temperature as well.
            double vp = Edlen.GetPartialPressureOfWaterVapor(airHumidity, airTemp);
            record.Add("PartialPressureOfWaterVapor", new SensorReading(vp, SensorStatus.Ok));

            Reading newLambda = m_laser.GetLambda(record);
            Interlocked.Exchange(ref m_lambda, newLambda);
        }

        [ComVisible(false)]
        private void InternalUpdateMaterialCompensation()
        {
            InternalUpdateMaterialCompensation2(m_weatherStation.AverageMaterialTemperature);
        }

        [ComVisible(false)]
        private void InternalUpdateMaterialCompensation2(double dMatTemp)
        {
            // The laser derives the factor from the material temperature and its own
            // ExpansionCoefficient; only the numeric value is kept.
            Reading newMatCompFactor = m_laser.GetMaterialCompensationFactor(dMatTemp);
            Interlocked.Exchange(ref m_matCompFactor, newMatCompFactor.ValueOf);
        }

        [ComVisible(false)]
        private static SynchronizationContext SynchronizationContext
        {
            // Static, and works on the current thread; the base SynchronizationContext.Post queues
            // work to the thread pool, so events then arrive on pool threads.
            get
            {
                if (System.Threading.SynchronizationContext.Current == null)
                    System.Threading.SynchronizationContext.SetSynchronizationContext(new System.Threading.SynchronizationContext());
                return System.Threading.SynchronizationContext.Current;
            }
        }

        #region Event Handling
        [ComVisible(false)]
        private void OnXC10StatusChanged(XCStatus newStatus)
        {
            m_context.Post(delegate(object s)
            {
                // Copying the delegate to a local means that unsubscribing between the null check
                // and the call cannot cause a null invocation.
                IDX10AdaptorEvents_XC10StatusChangedEventHandler handler = this.XC10StatusChanged;

                if (handler != null && !this.disposed)
                    handler(this, newStatus);
            }, null);
        }

        [ComVisible(false)]
        private void OnXL10StatusChanged(XLStatus newStatus)
        {
            m_context.Post(delegate(object s)
            {
                IDX10AdaptorEvents_XL10StatusChangedEventHandler handler = this.XL10StatusChanged;

                if (handler != null && !this.disposed)
                    handler(this, newStatus);
            }, null);
        }
        #endregion
        #endregion
    }
    #endregion
}
