using Microsoft.Practices.Prism.PubSubEvents;
using Meltazo.Calibration.Devices.XM;
using Meltazo.Calibration.Jalvifen.Infrastructure;
using Meltazo.Calibration.Jalvifen.Models.XM60;
using Meltazo.Calibration.UnitService.Interface;
using System;
using System.Diagnostics.CodeAnalysis;
using System.Threading;
using System.Windows.Media.Media3D;

namespace Meltazo.Calibration.Jalvifen.ViewModels.XM60
{
    /// <summary>
    /// View model for the XM-60 device view.
    /// </summary>
    public class XM60ViewModel : ViewModelBase        
    {
        private SynchronizationContext m_context;
        private IXM60LaserSystem m_laser;

        private const double SignalCutOff = 3000.0;

        private IEventAggregator m_eventAggregator; 
        private IUnit m_targetMetres;
        private IUnit m_errorMetres;
        private IUnit m_angularErrorRadians;

        /// <summary>
        /// Constructor
        /// </summary>
        /// <param name="unitService">Service containing unit conversions it can perform.</param>
        /// <param name="laser">Instance of <see cref="IXM60LaserSystem"/> managing the XM-60.</param>
        /// <param name="eventAggregator">Event aggregator used to publish device changes.</param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods")]
        public XM60ViewModel(IUnitService unitService, IXM60LaserSystem laser, IEventAggregator eventAggregator)
        {
            Guard.ArgumentNotNull(unitService, "unitService");
            Guard.ArgumentNotNull(laser, "laser");
            Guard.ArgumentNotNull(eventAggregator, "eventAggregator");

            // Connection notifications are posted back through this context. When none exists, a
            // default context posts them to the thread pool.
            m_context = SynchronizationContext.Current ?? new SynchronizationContext();
            m_laser = laser;
            m_eventAggregator = eventAggregator;
            // Raises a SignalStrength change at once, so bindings start from zero.
            SignalStrength = 0;
            
            m_targetMetres = unitService.FindUnit("metres", "UT_LENGTH", "Target");
            m_errorMetres = unitService.FindUnit("metres", "UT_LENGTH", "Error");
            m_angularErrorRadians = unitService.FindUnit("radians", "UT_ANGLE", "AngularError");
            
            // Every display value starts as NaN so no stale number shows before the first valid
            // reading.
            Distance = new Measurement(double.NaN, m_targetMetres).ToLocale();
            Pitch = new Measurement(double.NaN, m_angularErrorRadians).ToLocale();
            Yaw = new Measurement(double.NaN, m_angularErrorRadians).ToLocale();
            StraightnessX = new Measurement(double.NaN, m_errorMetres).ToLocale();
            StraightnessY = new Measurement(double.NaN, m_errorMetres).ToLocale();
            Roll = new Measurement(double.NaN, m_angularErrorRadians).ToLocale();

            // Subscriptions come last, so handlers only ever see fully initialised fields and
            // units.
            m_laser.ConnectionStatusChanged += ConnectionStatusChanged;
            m_laser.LatestReadingUpdated += LatestReadingUpdated;
        }

        /// <summary>
        /// Called any time the XM60 produces a new reading.
        /// </summary>
        private void LatestReadingUpdated(object sender, System.EventArgs e)
        {
            // Both statuses are taken before the checks below, which read these properties rather
            // than the device.
            LaunchStatus = m_laser.LaunchStatus;
            ReceiverStatus = m_laser.ReceiverStatus;
            var t = new Vector3D(m_laser.Tx, m_laser.Ty, m_laser.Tz);
            var r = new Vector3D(m_laser.Rx, m_laser.Ry, m_laser.Rz);

            // Launcher faults in this mask, or an overheat danger, blank distance, pitch and yaw.
            // Receiver-derived values are judged separately below.
            if (((int)LaunchStatus & 0x906C) != 0
                || LaunchStatus.HasFlag(LaunchStatus.OverheatDanger)
            )
            {
                Distance = Distance.ModifyQuantity(double.NaN);
                Pitch = Pitch.ModifyQuantity(double.NaN);
                Yaw = Yaw.ModifyQuantity(double.NaN);
            }
            else
            {
                // Distance is the translation projected onto the test axis. With t = (0.2, 0, 0)
                // and a test vector of (1, 0, 0), the distance is 0.2 m.
                double targetDistance = Vector3D.DotProduct(t, m_laser.OrientationRecord.TestVector);
                Measurement positionMeasurement = new Measurement(targetDistance, m_targetMetres);
                Distance = positionMeasurement.ToLocale();

                // Yaw is a Rotation_z about a vector that lies along the xy-plane. Given by a dot product between R and e_y.
                // Pitch is a Rotation_y about a vector that lies along the xz-plane. Given by a dot product between R and e_x.
                double yawRotationAngle = DotProductNaNTolerant(r, m_laser.OrientationRecord.OrthogonalVector1);
                Measurement yawMeasurement = new Measurement(yawRotationAngle, m_angularErrorRadians);
                Pitch = yawMeasurement.ToLocale();

                double pitchRotationAngle = DotProductNaNTolerant(r, m_laser.OrientationRecord.OrthogonalVector2);
                Measurement pitchMeasurement = new Measurement(pitchRotationAngle, m_angularErrorRadians);
                Yaw = pitchMeasurement.ToLocale();
            }

            // Receiver faults blank straightness, roll and intensity independently of the launcher
            // result above.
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
            }
            else
            {
                // Straightness is the translation projected onto the two axes orthogonal to the
                // test axis. These use the plain dot product, so any NaN component gives NaN.
                double straightnessX = Vector3D.DotProduct(t, m_laser.OrientationRecord.OrthogonalVector1);
                Measurement straightnessMeasurementX = new Measurement(straightnessX, m_errorMetres);
                StraightnessX = straightnessMeasurementX.ToLocale();

                double straightnessY = Vector3D.DotProduct(t, m_laser.OrientationRecord.OrthogonalVector2);
                Measurement straightnessMeasurementY = new Measurement(straightnessY, m_errorMetres);
                StraightnessY = straightnessMeasurementY.ToLocale();

                // Roll is blanked while ambient light is being monitored, even if the receiver is
                // otherwise healthy.
                if (m_laser.IsMonitoringAmbientLight)
                    Roll = Roll.ModifyQuantity(double.NaN);
                else
                {
                    double rollRotationAngle = Vector3D.DotProduct(r, m_laser.OrientationRecord.TestVector);
                    Measurement rollMeasurement = new Measurement(rollRotationAngle, m_angularErrorRadians);
                    Roll = rollMeasurement.ToLocale();
                }

                Intensity = m_laser.Intensity;
            }

            // These values are copied on every reading regardless of launcher or receiver faults.
            Aligned = m_laser.Aligned;
            SignalStrength = m_laser.SignalStrength;
            IsSynchronized = m_laser.IsSynchronized;            
            BatteryChargeRemaining = m_laser.BatteryChargeRemaining;
           
            // IsReceiverStatusOk is computed from ReceiverStatus and Intensity, so its change is
            // raised only after both have been set.
            RaisePropertyChanged("IsReceiverStatusOk");
            RaisePropertyChanged("IsLowAccuracy");
        }

        /// <summary>
        /// Customized Vector3D.DotProduct that handles different combinations of NaN and number by replacing NaN * x = NaN with NaN * 0 = 0.
        /// </summary>
        /// <param name="vectorA">First vector.</param>
        /// <param name="vectorB">Second vector.</param>
        /// <returns>The scalar dot product of vectorA * vectorB</returns>
        public static double DotProductNaNTolerant(Vector3D vectorA, Vector3D vectorB)
        {
            // In IEEE arithmetic, NaN * 0 is NaN. Each term is forced to 0 only when a NaN meets
            // an exact zero. For example, (NaN, 1, 2)·(0, 3, 4) gives 0 + 3 + 8 = 11, where the
            // plain product would give NaN.
            double xProduct = vectorA.X * vectorB.X;
            if (double.IsNaN(xProduct))
            {
                // A NaN paired with any non-zero value, or NaN paired with NaN, still yields NaN,
                // so the sum stays NaN.
                if ((double.IsNaN(vectorA.X) && vectorB.X == 0) || (double.IsNaN(vectorB.X) && vectorA.X == 0))
                {
                    xProduct = 0;
                }
            }

            double yProduct = vectorA.Y * vectorB.Y;
            if (double.IsNaN(yProduct))
            {
                if ((double.IsNaN(vectorA.Y) && vectorB.Y == 0) || (double.IsNaN(vectorB.Y) && vectorA.Y == 0))
                {
                    yProduct = 0;
                }
            }

            double zProduct = vectorA.Z * vectorB.Z;
            if (double.IsNaN(zProduct))
            {
                if ((double.IsNaN(vectorA.Z) && vectorB.Z == 0) || (double.IsNaN(vectorB.Z) && vectorA.Z == 0))
                {
                    zProduct = 0;
                }
            }

            // Infinity multiplied by zero also gives NaN. That term is left as NaN, because only
            // the NaN operand case is handled.
            return xProduct + yProduct + zProduct;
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

                // If we are connected, raise the property-changed event for the serial number. If we are disconnected, the UI needs 
                // to be able to retain a copy of the serial number, so we do not want to raise the property-changed event in that case.
                if (this.ConnectionStatus != ConnectionStatus.NotConnected)
                    RaisePropertyChanged("SerialNumber");
            }, null);

            // Published on the device event's own thread, not through m_context. Subscribers
            // cannot assume the UI thread.
            m_eventAggregator.GetEvent<Infrastructure.DeviceChangedEvent>().Publish(EventArgs.Empty);
        }


        /// <summary>
        /// Get a description of the connection status of <see cref="IXM60Device"/>.
        /// </summary>
        public ConnectionStatus ConnectionStatus
        {
            get { return m_laser.ConnectionStatus; }
        }
        
        /// <summary>
        /// Get the serial number of the device.
        /// </summary>
        public string SerialNumber
        {
            get { return m_laser.SerialNumber; }
        }

        /// <summary>
        /// Gets the strength of the laser signal.
        /// </summary>
        public int SignalStrength
        {
            get { return m_signalStrength; }
            private set
            {
                m_signalStrength = value;
                RaisePropertyChanged("SignalStrength");
            }
        }
        private int m_signalStrength;

        /// <summary>
        /// Gets <see cref="LaunchStatus"/>, an enumerated representation of the error state of the XM60's Laser Launcher.
        /// </summary>
        public LaunchStatus LaunchStatus
        {
            get { return m_launchStatus; }
            private set
            {
                m_launchStatus = value;
                RaisePropertyChanged("LaunchStatus");
            }
        }
        private LaunchStatus m_launchStatus;

        /// <summary>
        /// Gets <see cref="ReceiverStatus"/>, an enumerated representation of the error state of the XM60's Laser Receiver.
        /// </summary>
        public ReceiverStatus ReceiverStatus
        {
            get { return m_receiverStatus; }
            private set
            {
                m_receiverStatus = value;
                RaisePropertyChanged("ReceiverStatus");
                // IsRollTuning is read from the laser system, not from the status itself. It is
                // re-announced with every status update so the view re-reads it on each reading.
                RaisePropertyChanged("IsRollTuning");
            }
        }
        private ReceiverStatus m_receiverStatus;

        /// <summary>
        /// Gets the test distance, with units converted to the currently selected unit type.
        /// </summary>
        public Measurement Distance
        {
            get { return m_distance; }
            private set
            {
                m_distance = value;
                RaisePropertyChanged("Distance");
            }
        }
        private Measurement m_distance;

        /// <summary>
        /// Gets the pitch error (Rotation about Y axis), with units converted to the currently selected unit type.
        /// </summary>
        public Measurement Pitch
        {
            get { return m_pitch; }
            private set
            {
                m_pitch = value;
                RaisePropertyChanged("Pitch");
            }
        }
        private Measurement m_pitch;

        /// <summary>
        /// Gets the Yaw error (Rotation about Z axis), with units converted to the currently selected unit type.
        /// </summary>
        public Measurement Yaw
        {
            get { return m_yaw; }
            private set
            {
                m_yaw = value;
                RaisePropertyChanged("Yaw");
            }
        }
        private Measurement m_yaw;

        /// <summary>
        /// Gets the X straightness value, with units converted to the currently selected unit type.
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
        /// Gets the Y straightness value, with units converted to the currently selected unit type.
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
        /// Gets the value of roll read from the laser system.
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
        /// Gets / sets whether the low-level software has determined the XM60 is aligned for the currently selected measurement.
        /// </summary>
        public bool Aligned
        {
            get { return m_aligned; }
            set
            {
                m_aligned = value;
                RaisePropertyChanged("Aligned");
            }
        }
        private bool m_aligned;

        /// <summary>
        /// Gets / sets whether the XM60 is synchronized.
        /// </summary>
        public bool IsSynchronized
        {
            get { return m_isSynchronized; }
            private set
            {
                m_isSynchronized = value;
                RaisePropertyChanged("IsSynchronized");
            }
        }
        private bool m_isSynchronized;

        /// <summary>
        /// Gets whether the receiver status is okay, used to control whether measurements are started.
        /// </summary>
        public bool IsReceiverStatusOk
        {
            // Same rule as the alignment view: no bit of the mask set and intensity at or above
            // 3000, so NaN intensity always fails.
            get { return ((int)ReceiverStatus & 0x1D8002) == 0 && Intensity >= XM60ViewModel.SignalCutOff; }
        }

        /// <summary>
        /// Gets / sets the charge remaining in the battery -- used only for the indicator.
        /// </summary>
        public double BatteryChargeRemaining
        {
            get { return m_batteryChargeRemaining; }
            private set
            {
                m_batteryChargeRemaining = value;
                RaisePropertyChanged("BatteryChargeRemaining");
            }
        }
        private double m_batteryChargeRemaining;

        /// <summary>
        /// Gets whether the XM60 is currently in a roll tuning process
        /// </summary>
        public bool IsRollTuning
        {
            // This guards against a null laser system, although the constructor rejects a null
            // one.
            get { return m_laser != null && m_laser.IsRollTuning; }
        }
    }
}
