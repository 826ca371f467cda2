using Microsoft.Practices.Unity;
using Meltazo.Calibration.Devices.XM;
using Meltazo.Calibration.Jalvifen.Infrastructure;
using Meltazo.Calibration.Jalvifen.Models.XM60;
using Meltazo.Calibration.Jalvifen.Services;
using Meltazo.Calibration.Jalvifen.Views.Commands;
using Meltazo.Calibration.UnitService.Interface;
using Meltazo.IO.ChannelFilters;
using System;
using System.Diagnostics.CodeAnalysis;
using System.Threading;
using System.Threading.Tasks;

namespace Meltazo.Calibration.Jalvifen.ViewModels.XM60
{
    /// <summary>
    /// View model for XM60 alignment views.
    /// </summary>
    public class XM60AlignmentViewModel : ViewModelBase
    {
        /// <summary>
        /// Captured on the constructing thread so that connection-status notifications raised from
        /// device events can be posted back to it. When there is no current context, a default one
        /// is used, which runs posted callbacks on the thread pool.
        /// </summary>
        private SynchronizationContext m_context;
        private IXM60Device m_laser;
        private IUnit m_metres;
        private IUnit m_microns;
        private IUnit m_radians;
        private IUnit m_urads;
        private IUnit m_degrees;
        /// <summary>
        /// Roll counts as aligned only strictly between these bounds, -250 to +250 microradians. A
        /// roll of exactly 250 urad is therefore not aligned.
        /// </summary>
        private Measurement m_negativeAlignment; 
        private Measurement m_positiveAlignment; 

        /// <summary>
        /// Minimum intensity for IsReceiverStatusOk. A reading of 2999.9 fails even when no
        /// receiver status bit in the mask is set.
        /// </summary>
        private const double SignalCutOff = 3000.0;
        private bool m_rollSaturated;
        private bool m_isRollAligned;
        private bool m_isYawAligned;
        private bool m_isPitchAligned;
        private bool m_isStraightnessAligned;

        /// <summary>
        /// UpdateInterval is not read anywhere in this class.
        /// </summary>
        private const int UpdateInterval = 25;

        private bool m_additionalControlsVisible;

        private AsyncCommand m_monitorAmbientLight;
        private StartTestCommand m_startTestCommand;

        private Boxcar2Filter m_yawAveraging;
        private Boxcar2Filter m_pitchAveraging;

        private IXM60LaserSystem m_laserSystem;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="unitService"><see cref="IUnitService"/> instance containing unit conversions it can perform.</param>
        /// <param name="xm60Service">XM60 device service.</param>
        /// <param name="laserSystem"><see cref="IXM60LaserSystem"/> instance that manages the XM60 device.</param>
        /// <param name="startTestCommand">Command used to start the guided overview test.</param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods")]
        public XM60AlignmentViewModel(IUnitService unitService, IDeviceService<IXM60Device> xm60Service, IXM60LaserSystem laserSystem, StartTestCommand startTestCommand)
        {
            // A null argument stops construction here, before any event subscription is made.
            Guard.ArgumentNotNull(unitService);
            Guard.ArgumentNotNull(xm60Service);
            Guard.ArgumentNotNull(laserSystem);
            Guard.ArgumentNotNull(startTestCommand);

            // Device events may arrive on another thread, so UI notifications for connection
            // changes are posted through this context.
            m_context = SynchronizationContext.Current ?? new SynchronizationContext();
            m_startTestCommand = startTestCommand;
            // The start-test command asks this view model whether it may run. It is blocked while
            // ambient light is being monitored.
            m_startTestCommand.RegisterCanExecute(CanStartTest);

            xm60Service.CurrentChanged += xm60Service_CurrentChanged;
            // m_laser must be assigned before the first ConnectionStatusChanged subscription. The
            // CurrentChanged handler later detaches from whichever device is held here.
            m_laser = xm60Service.Current;
            m_laser.ConnectionStatusChanged += ConnectionStatusChanged;
            
            m_metres = unitService.FindUnit("metres", "UT_LENGTH");
            m_microns = unitService.FindUnit("micrometres", "UT_LENGTH", "Error");
            m_radians = unitService.FindUnit("radians", "UT_ANGLE");
            m_urads = unitService.FindUnit("microradians", "UT_ANGLE", "AngularError");
            m_degrees = unitService.FindUnit("targetDegrees", "UT_ANGLE");
            // The roll tolerance is expressed in microradians, so a Roll value in the same unit
            // compares directly.
            m_negativeAlignment = new Measurement(-250, m_urads);
            m_positiveAlignment = new Measurement(250, m_urads);

            // Readings start as NaN so the view shows no value until the first valid reading
            // arrives.
            StraightnessX = new Measurement(double.NaN, m_microns);
            StraightnessY = new Measurement(double.NaN, m_microns);
            Roll = new Measurement(double.NaN, m_urads);
            AbsolutePitch = new Measurement(double.NaN, m_radians);
            AbsoluteYaw = new Measurement(double.NaN, m_radians);

            // Pitch and yaw are smoothed over a 40-sample boxcar before being compared with the
            // tolerances. A sudden step only shows fully after the window has filled with new
            // samples.
            m_pitchAveraging = new Boxcar2Filter(40);
            m_yawAveraging = new Boxcar2Filter(40);
            m_pitchAveraging.ResetFilter();
            m_yawAveraging.ResetFilter();

            // The ambient-light command stays disabled until CanMonitorAmbientLight allows it. It
            // is re-queried after every reading and every connection change.
            m_monitorAmbientLight = AsyncCommandFactory.Create(HandleMonitorAmbientLight, CanMonitorAmbientLight);
            m_laserSystem = laserSystem;
            // Subscribing last means readings cannot reach OnLatestReadingUpdated before the
            // units, filters and command it uses exist.
            m_laserSystem.LatestReadingUpdated += LatestReadingUpdated;
        }

        private bool CanStartTest()
        {
            return !m_laserSystem.IsMonitoringAmbientLight;
        }

        /// <summary>
        /// Monitoring runs until the caller cancels or the configured recording time elapses. Both
        /// cases end in TaskCanceledException, and only that path evaluates the light level.
        /// </summary>
        private async Task HandleMonitorAmbientLight(CancellationToken token)
        {
            try
            {
                // Null means "not yet judged", so the view clears any earlier pass or fail while a
                // new recording runs.
                AmbientLightLevelOk = null;
                var timeoutSource = new CancellationTokenSource(Properties.Settings.Default.AmbientLightRecordingTimeMs);
                var combined = CancellationTokenSource.CreateLinkedTokenSource(token, timeoutSource.Token);
                await m_laserSystem.MonitorAmbientLight(combined.Token);
            }
            catch (TaskCanceledException)
            {
                // The level is computed from whatever was recorded, whether cancellation came from
                // the timeout or from the user.
                var result = m_laserSystem.CalculateAmbientLightLevel();
                // A NaN level leaves AmbientLightLevelOk at null rather than reporting a pass or a
                // fail.
                if (!double.IsNaN(result))
                {
                    // The comparison is strict: a level equal to the warning setting counts as not
                    // OK.
                    AmbientLightLevelOk = result < Properties.Settings.Default.AmbientLightWarningLevel;
                }
            }
            catch (Exception)
            {
            }
        }

        private bool CanMonitorAmbientLight()
        {
            // This uses the same receiver-status mask as IsReceiverStatusOk but ignores intensity,
            // so a weak but error-free signal can still start monitoring.
            return m_laser.ConnectionStatus == ConnectionStatus.Connected && (((int)ReceiverStatus & 0x1D8002) == 0);
        }

        /// <summary>
        /// Gets <see cref="IAsyncCommand"/> to monitor ambient light levels.
        /// </summary>
        public IAsyncCommand MonitorAmbientLightCommand { get { return m_monitorAmbientLight; } }

        /// <summary>
        /// Verifies the XM-60 alignment status. If the device is connected and the additional XM-60 controls are visible, the link is assumed to be valid.
        /// </summary>
        public bool VerifyXM60Alignment()
        {
            bool valid = false;

            // The check passes if the device is connected while the additional controls are shown,
            // whatever the individual alignment flags say. Otherwise all four alignment flags must
            // hold.
            if ((m_laser.ConnectionStatus == ConnectionStatus.Connected && AdditionalAlignmentControlsVisible)
                || IsAligned)
                valid = true;

            return valid;
        }

        /// <summary>
        /// Invoked whenever an XM60 becomes the current one.
        /// </summary>
        private void xm60Service_CurrentChanged(object sender, EventArgs e)
        {
            // Detach from the previous device first, so its connection events no longer reach this
            // view model.
            m_laser.ConnectionStatusChanged -= ConnectionStatusChanged;

            IDeviceService<IXM60Device> service = sender as IDeviceService<IXM60Device>;
            // This assumes the sender is the device service. Any other sender makes service null,
            // and this line throws.
            m_laser = service.Current;
            m_laser.ConnectionStatusChanged += ConnectionStatusChanged;

            // Raise a property-changed event for the new connection status, so that the UI updates.
            m_context.Post(x =>
            {
                RaisePropertyChanged("ConnectionStatus");
                m_monitorAmbientLight.RaiseCanExecuteChanged();
            }, null);
        }

        /// <summary>
        /// Called any time the laser system produces a new reading.
        /// </summary>
        private void LatestReadingUpdated(object sender, System.EventArgs e)
        {
            // Raised by the laser system, possibly off the UI thread. Unlike connection changes,
            // readings are not posted through m_context.
            OnLatestReadingUpdated();
        }

        /// <summary>
        /// Update the view model with the latest reading from the Laser System.
        /// </summary>
        private void OnLatestReadingUpdated()
        {
            // The status is copied first, because both the validity check and the saturation check
            // below read this property, not the device.
            ReceiverStatus = m_laser.ReceiverStatus;

            // When any of these receiver faults is set, every derived value becomes NaN. The pitch
            // and yaw alignment flags are left as they were, and the filters are not fed.
            if (ReceiverStatus.HasFlag(ReceiverStatus.Signal4SumTooLow)
                || ReceiverStatus.HasFlag(ReceiverStatus.ReceivedSignalTooWeak)
                || ReceiverStatus.HasFlag(ReceiverStatus.ReceivedSignalTooStrong)
                || ReceiverStatus.HasFlag(ReceiverStatus.ReceiverNotFacingLauncher)
                || ReceiverStatus.HasFlag(ReceiverStatus.TooBackwardOfBeam)
            )
            {
                StraightnessX = StraightnessX.ModifyQuantity(double.NaN);
                StraightnessY = StraightnessY.ModifyQuantity(double.NaN);
                Roll = Roll.ModifyQuantity(double.NaN);
                Intensity = double.NaN;
                AbsolutePitch = AbsolutePitch.ModifyQuantity(double.NaN);
                AbsoluteYaw = AbsoluteYaw.ModifyQuantity(double.NaN);
            }
            else
            {
                // Raw straightness arrives in metres and is shown in micrometres. For example,
                // 0.000012 m becomes 12 um.
                var x = new Measurement(m_laser.RawStraightnessX, m_metres);
                StraightnessX = x.ToUnit(m_microns);
                var y = new Measurement(m_laser.RawStraightnessY, m_metres);
                StraightnessY = y.ToUnit(m_microns);

                // Roll is blanked while ambient light is monitored. The Roll value then feeds into
                // IsRollAligned below.
                if (m_laserSystem.IsMonitoringAmbientLight)
                    Roll = Roll.ModifyQuantity(double.NaN);
                else
                {
                    var r = new Measurement(m_laser.RawRoll, m_radians);
                    Roll = r.ToUnit(m_urads);
                }

                Intensity = m_laser.Intensity;

                // The filtered value, not the raw reading, drives both the displayed pitch and the
                // tolerance check.
                var pitch = m_pitchAveraging.Process(m_laser.AbsolutePitch);
                var absolutePitch = new Measurement(pitch, m_radians);
                // Converted from radians to degrees, so the tolerance setting below is in degrees.
                AbsolutePitch = absolutePitch.ToUnit(m_degrees);

                var yaw = m_yawAveraging.Process(m_laser.AbsoluteYaw);
                var absoluteYaw = new Measurement(yaw, m_radians);
                AbsoluteYaw = absoluteYaw.ToUnit(m_degrees);

               
                // The tolerance is inclusive and symmetric. With a tolerance of 0.5, a pitch of
                // -0.5 degrees counts as aligned.
                IsPitchAligned = Math.Abs(AbsolutePitch.Quantity) <= Meltazo.Calibration.Jalvifen.Properties.Settings.Default.AbsolutePitchToleranceDegrees;
                IsYawAligned = Math.Abs(AbsoluteYaw.Quantity) <= Meltazo.Calibration.Jalvifen.Properties.Settings.Default.AbsoluteYawToleranceDegrees;
            }

            // This runs for every reading, including ones where Roll was just set to NaN, so the
            // result then depends on how Measurement compares NaN.
            if (Roll.CompareTo(m_negativeAlignment) > 0 && Roll.CompareTo(m_positiveAlignment) < 0)
                IsRollAligned = true;
            else
                IsRollAligned = false;

            if (ReceiverStatus.HasFlag(ReceiverStatus.SaturationRM))
                IsRollSaturated = true;
            else
                IsRollSaturated = false;

            // Straightness alignment comes from the device, not from the straightness values
            // computed here.
            IsStraightnessAligned = m_laser.Aligned;

            // IsReceiverStatusOk has no setter, so its change is announced here after
            // ReceiverStatus and Intensity have both been updated.
            RaisePropertyChanged("IsReceiverStatusOk");
            // Receiver status may have changed, so the ambient-light command's availability is
            // re-evaluated.
            m_monitorAmbientLight.RaiseCanExecuteChanged();
        }

        /// <summary>
        /// Called any time the XM60 connects, disconnects, or has some other change in connection status.
        /// </summary>
        private void ConnectionStatusChanged(object sender, ConnectionStatusChangedEventArgs e)
        {
            // Raise a property changed event for connection status, so the UI updates that information.
            m_context.Post(x =>
            {
                RaisePropertyChanged("ConnectionStatus");
                m_monitorAmbientLight.RaiseCanExecuteChanged();
            }, null);
        }

        /// <summary>
        /// Get a description of the connection status of <see cref="IXM60Device"/>.
        /// </summary>
        public ConnectionStatus ConnectionStatus
        {
            get { return m_laser.ConnectionStatus; }
        }

        /// <summary>
        /// Get the current straightness in X.
        /// </summary>
        public Measurement StraightnessX
        {
            get { return m_straightnessX; }
            private set
            {
                m_straightnessX = value;
                RaisePropertyChanged("StraightnessX");
            }
        }
        private Measurement m_straightnessX;

        /// <summary>
        /// Get the current straightness in Y.
        /// </summary>
        public Measurement StraightnessY
        {
            get { return m_straightnessY; }
            private set
            {
                m_straightnessY = value;
                RaisePropertyChanged("StraightnessY");
            }
        }
        private Measurement m_straightnessY;

        /// <summary>
        /// Get the value of roll read from the laser system.
        /// </summary>
        public Measurement Roll
        {
            get { return m_roll; }
            private set
            {
                m_roll = value;
                RaisePropertyChanged("Roll");
            }
        }
        private Measurement m_roll;

        /// <summary>
        /// Gets the latest reported signal intensity.
        /// </summary>
        public double Intensity
        {
            get { return m_intensity; }
            set
            {
                m_intensity = value;
                RaisePropertyChanged("Intensity");
            }
        }
        private double m_intensity;

        /// <summary>
        /// Gets / sets whether the low-level software has determined the XM60 is aligned for straightness measurement.
        /// </summary>
        public bool IsStraightnessAligned
        {
            get { return m_isStraightnessAligned; }
            set
            {
                m_isStraightnessAligned = value;
                RaisePropertyChanged("IsStraightnessAligned");
            }
        }

        /// <summary>
        /// Gets whether yaw is within the configured tolerance.
        /// </summary>
        public bool IsYawAligned
        {
            get { return m_isYawAligned; }
            set
            {
                m_isYawAligned = value;
                RaisePropertyChanged("IsYawAligned");
            }
        }

        /// <summary>
        /// Gets whether pitch is within the configured tolerance.
        /// </summary>
        public bool IsPitchAligned
        {
            get { return m_isPitchAligned; }
            set
            {
                m_isPitchAligned = value;
                RaisePropertyChanged("IsPitchAligned");
            }
        }

        /// <summary>
        /// Gets <see cref="ReceiverStatus"/>, an enumerated value describing the receiver's signal strength or error conditions.
        /// </summary>
        public ReceiverStatus ReceiverStatus
        {
            get { return m_receiverStatus; }
            private set
            {
                m_receiverStatus = value;
                RaisePropertyChanged("ReceiverStatus");
            }
        }
        private ReceiverStatus m_receiverStatus;

        /// <summary>
        /// Gets whether the receiver status is okay, used to control whether measurements are started.
        /// </summary>
        public bool IsReceiverStatusOk
        {
            // Both conditions must hold: no masked receiver status bit set, and intensity at or
            // above 3000. A NaN intensity always fails the comparison.
            get { return ((int)ReceiverStatus & 0x1D8002) == 0 && Intensity >= XM60AlignmentViewModel.SignalCutOff; }
        }

        /// <summary>
        /// Gets / sets whether the XM60 is synchronized.
        /// </summary>
        public bool IsSynchronized { get; set; }

        /// <summary>
        /// Gets whether the laser system is aligned for roll measurement.
        /// </summary>
        public bool IsRollAligned
        {
            get { return m_isRollAligned; }
            set
            {
                m_isRollAligned = value;
                RaisePropertyChanged("IsRollAligned");
            }
        }

        /// <summary>
        /// Gets whether the laser system is saturated for roll measurement.
        /// </summary>
        public bool IsRollSaturated
        {
            get { return m_rollSaturated; }
            set
            {
                m_rollSaturated = value;
                RaisePropertyChanged("IsRollSaturated");
            }
        }

        /// <summary>
        /// Gets the absolute pitch reported by the XM-60 (stand alone absolute pitch reading).
        /// </summary>
        public Measurement AbsolutePitch
        {
            get { return m_absolutePitch; }
            private set
            {
                m_absolutePitch = value;
                RaisePropertyChanged("AbsolutePitch");
            }
        }
        private Measurement m_absolutePitch;

        /// <summary>
        /// Gets the absolute yaw reported by the XM-60 (stand alone absolute yaw reading).
        /// </summary>
        public Measurement AbsoluteYaw
        {
            get { return m_absoluteYaw; }
            private set
            {
                m_absoluteYaw = value;
                RaisePropertyChanged("AbsoluteYaw");
            }
        }
        private Measurement m_absoluteYaw;

        /// <summary>
        /// Gets whether the XM60 is aligned for straightness, roll, pitch and yaw.
        /// </summary>
        public bool IsAligned
        {
            // The four flags are read as they stand. Readings blanked by receiver faults leave the
            // pitch and yaw flags at their last values.
            get { return IsStraightnessAligned && IsRollAligned && IsPitchAligned && IsYawAligned; }
        }

        /// <summary>
        /// Gets / sets whether the additional XM-60 controls are visible.
        /// </summary>
        public bool AdditionalAlignmentControlsVisible
        {
            get { return m_additionalControlsVisible; }
            set
            {
                m_additionalControlsVisible = value;
                RaisePropertyChanged("AdditionalAlignmentControlsVisible");
            }
        }

        /// <summary>
        /// Gets whether the ambient light monitor is visible.
        /// </summary>
        [SuppressMessage("Microsoft.Performance", "CA1822:MarkMembersAsStatic")]
        public bool IsAmbientLightMonitorVisible 
        { 
            // Read from application settings on each access. No change notification is raised if
            // the setting changes.
            get { return Properties.Settings.Default.AmbientLightMonitoringEnabled; }
        }

        /// <summary>
        /// Gets whether the recorded ambient light level is acceptable for alignment.
        /// </summary>
        public bool? AmbientLightLevelOk
        {
            get { return m_ambientLightLevelOk; }
            private set 
            {
                m_ambientLightLevelOk = value;
                RaisePropertyChanged("AmbientLightLevelOk");
            }
        }
        private bool? m_ambientLightLevelOk;
    }
}
