/*
 * Decorates an XM60 laser system so that ambient-light use is reported to the analytics monitor
 * while everything else is passed to the wrapped system. Of all members, only MonitorAmbientLight
 * and CalculateAmbientLightLevel touch the monitor: the first counts a feature use before starting
 * the wrapped task, and the second records the computed light level as a feature value. Every
 * other property, event and method forwards straight to the wrapped instance, with no state,
 * caching or tracking here. ModuleInit resolves this type and registers it in place of the
 * original XM60 system.
 */
using System;
using System.Collections.Generic;
using System.Windows.Media.Media3D;
using EQATEC.Analytics.Monitor;
using Meltazo.Calibration;
using Meltazo.Calibration.Devices.XM;
using Meltazo.Calibration.Jalvifen.Api;
using Meltazo.Calibration.Jalvifen.Infrastructure;
using Meltazo.Calibration.Jalvifen.Models;
using Meltazo.Calibration.Jalvifen.Models.XM60;

namespace Jalvifen.Analytics
{
    public class MonitorXM60LaserSystem : IXM60LaserSystem
    {
        /// <summary>
        /// The wrapped system receives every call; this class keeps no state of its own beyond
        /// these two references.
        /// </summary>
        private IXM60LaserSystem m_existing;
        private IAnalyticsMonitor m_monitor;

        /// <summary>
        /// Both arguments pass through Guard before being stored; the container supplies them when
        /// ModuleInit resolves this type.
        /// </summary>
        public MonitorXM60LaserSystem(IXM60LaserSystem existing, IAnalyticsMonitor monitor)
        {
            Guard.ArgumentNotNull(existing, "existing");
            Guard.ArgumentNotNull(monitor, "monitor");

            m_existing = existing;
            m_monitor = monitor;
        }

#pragma warning disable 1574
        #region IXM60LaserSystem Members
#pragma warning restore 1574
        
        /// <summary>
        /// Read-only values like this one are fetched from the wrapped system on each access, not
        /// cached, so each read sees the wrapped system's current value.
        /// </summary>
        public bool Aligned
        {
            get
            {
                return m_existing.Aligned;
            }
        }

        public IEnumerable<ChannelInformation> AvailableChannels
        {
            get
            {
                return m_existing.AvailableChannels;
            }
        }

        public double AveragingPeriod
        {
            get
            {
                return m_existing.AveragingPeriod;
            }
            // The setter passes the value to the wrapped system without checks, leaving validation
            // of the averaging period to it.
            set
            {
                m_existing.AveragingPeriod = value;
            }
        }

        public double BatteryChargeRemaining
        {
            get
            {
                return m_existing.BatteryChargeRemaining;
            }
        }

        /// <summary>
        /// Temperatures and the expansion coefficient are forwarded in whatever units the wrapped
        /// system uses; no compensation is applied here.
        /// </summary>
        public double LaunchTemperature
        {
            get
            {
                return m_existing.LaunchTemperature;
            }
        }

        public double ReceiverTemperature
        {
            get
            {
                return m_existing.ReceiverTemperature;
            }
        }

        public double CoefficientOfThermalExpansion
        {
            get
            {
                return m_existing.CoefficientOfThermalExpansion;
            }
            set
            {
                m_existing.CoefficientOfThermalExpansion = value;
            }
        }

        /// <summary>
        /// The wrapper returns whatever list the wrapped system returns, without copying it.
        /// </summary>
        public IList<string> ConnectedSensors
        {
            get
            {
                return m_existing.ConnectedSensors;
            }
        }

        public ConnectionStatus ConnectionStatus
        {
            get
            {
                return m_existing.ConnectionStatus;
            }
        }

        public IList<IDeviceInfoProvider> Devices
        {
            get
            {
                return m_existing.Devices;
            }
        }

        public double Distance
        {
            get
            {
                return m_existing.Distance;
            }
        }

        public double Intensity
        {
            get
            {
                return m_existing.Intensity;
            }
        }

        public bool IsDatumed
        {
            get
            {
                return m_existing.IsDatumed;
            }
        }

        public bool IsLatestReadingValid
        {
            get
            {
                return m_existing.IsLatestReadingValid;
            }
        }

        public bool IsMonitoringAmbientLight
        {
            get
            {
                return m_existing.IsMonitoringAmbientLight;
            }
        }

        public bool IsReady
        {
            get
            {
                return m_existing.IsReady;
            }
        }

        public bool IsRollTuning
        {
            get
            {
                return m_existing.IsRollTuning;
            }
        }

        public bool IsSynchronized
        {
            get
            {
                return m_existing.IsSynchronized;
            }
        }

        /// <summary>
        /// LatestReading and IsLatestReadingValid are read by separate calls to the wrapped system,
        /// so a caller reading both makes two independent reads.
        /// </summary>
        public double LatestReading
        {
            get
            {
                return m_existing.LatestReading;
            }
        }

        public LaunchStatus LaunchStatus
        {
            get
            {
                return m_existing.LaunchStatus;
            }
        }

        public MeasurementMode MeasurementMode
        {
            get
            {
                return m_existing.MeasurementMode;
            }
        }

        /// <summary>
        /// Forwarded as is; the wrapper adds no tracking to orientation changes.
        /// </summary>
        public OrientationRecord OrientationRecord
        {
            get
            {
                return m_existing.OrientationRecord;
            }
            set
            {
                m_existing.OrientationRecord = value;
            }
        }

        /// <summary>
        /// Channel choice is forwarded without checking that the value appears in
        /// AvailableChannels.
        /// </summary>
        public ChannelInformation PrimaryChannel
        {
            get
            {
                return m_existing.PrimaryChannel;
            }
            set
            {
                m_existing.PrimaryChannel = value;
            }
        }

        public ReceiverStatus ReceiverStatus
        {
            get
            {
                return m_existing.ReceiverStatus;
            }
        }

        /// <summary>
        /// Rotation and translation readings are forwarded one by one, with no conversion of units
        /// or sign.
        /// </summary>
        public double Rx
        {
            get
            {
                return m_existing.Rx;
            }
        }

        public double Ry
        {
            get
            {
                return m_existing.Ry;
            }
        }

        public double Rz
        {
            get
            {
                return m_existing.Rz;
            }
        }

        public IEnumerable<ChannelInformation> SelectedChannels
        {
            get
            {
                return m_existing.SelectedChannels;
            }
        }

        public string SerialNumber
        {
            get
            {
                return m_existing.SerialNumber;
            }
        }

        public int SignalStrength
        {
            get
            {
                return m_existing.SignalStrength;
            }
        }

        public double Tx
        {
            get
            {
                return m_existing.Tx;
            }
        }

        public double Ty
        {
            get
            {
                return m_existing.Ty;
            }
        }

        public double Tz
        {
            get
            {
                return m_existing.Tz;
            }
        }

        /// <summary>
        /// Like the readings above, these straightness and angle values come from the wrapped
        /// system with nothing added.
        /// </summary>
        public double StraightnessX
        {
            get
            {
                return m_existing.StraightnessX;
            }
        }
        public double StraightnessY
        {
            get
            {
                return m_existing.StraightnessY;
            }
        }
        public double Roll
        {
            get
            {
                return m_existing.Roll;
            }
        }
        public double AbsolutePitch
        {
            get
            {
                return m_existing.AbsolutePitch;
            }
        }
        public double AbsoluteYaw
        {
            get
            {
                return m_existing.AbsoluteYaw;
            }
        }
        public IEnumerable<MeasurementMode> SupportedMeasurementModes
        {
            get
            {
                return m_existing.SupportedMeasurementModes;
            }
        }
        /// <summary>
        /// Event accessors attach handlers to the wrapped system's event rather than to a field
        /// here. A handler added through this wrapper can therefore be removed through it with the
        /// same delegate, and this class never raises events itself.
        /// </summary>
        public event EventHandler ChannelsUpdated
        {
            add
            {
                m_existing.ChannelsUpdated += value;
            }
            remove
            {
                m_existing.ChannelsUpdated -= value;
            }
        }
        public event EventHandler<ConnectionStatusChangedEventArgs> ConnectionStatusChanged
        {
            add
            {
                m_existing.ConnectionStatusChanged += value;
            }
            remove
            {
                m_existing.ConnectionStatusChanged -= value;
            }
        }
        public event EventHandler LatestReadingUpdated
        {
            add
            {
                m_existing.LatestReadingUpdated += value;
            }
            remove
            {
                m_existing.LatestReadingUpdated -= value;
            }
        }
        public event EventHandler<WarningEventArgs> LowAccuracyOccurred
        {
            add
            {
                m_existing.LowAccuracyOccurred += value;
            }
            remove
            {
                m_existing.LowAccuracyOccurred -= value;
            }
        }
        public event EventHandler SelectedChannelsUpdated
        {
            add
            {
                m_existing.SelectedChannelsUpdated += value;
            }
            remove
            {
                m_existing.SelectedChannelsUpdated -= value;
            }
        }
        /// <summary>
        /// Preset, datum and mode commands run directly on the wrapped system, and none of them is
        /// tracked.
        /// </summary>
        public void AdjustPreset(double presetDelta)
        {
            m_existing.AdjustPreset(presetDelta);
        }
        public void ApplyPreset(double preset)
        {
            m_existing.ApplyPreset(preset);
        }
        public void ChangeMeasurementMode(MeasurementMode mode)
        {
            m_existing.ChangeMeasurementMode(mode);
        }
        public void Datum()
        {
            m_existing.Datum();
        }
        /// <summary>
        /// Async methods return the wrapped system's task itself rather than awaiting it, so
        /// exceptions and cancellation surface through that task unchanged.
        /// </summary>
        public System.Threading.Tasks.Task<System.Collections.Generic.IList<XM60Reading>> DetectMovementAsync(Point3D home, double threshold, System.Threading.CancellationToken token)
        {
            return m_existing.DetectMovementAsync(home, threshold, token);
        }
        public System.Threading.Tasks.Task DetectOverrunAsync(double target, double overrun, ApproachDirectionKind direction, System.Threading.CancellationToken token)
        {
            return m_existing.DetectOverrunAsync(target, overrun, direction, token);
        }
        /// <summary>
        /// The axis name is forwarded as is, with no tracking or validation here.
        /// </summary>
        public void HandleAxisChanged(string axis)
        {
            m_existing.HandleAxisChanged(axis);
        }
        public System.Threading.Tasks.Task PerformRollTuning(System.Threading.CancellationToken token)
        {
            return m_existing.PerformRollTuning(token);
        }
        public void RestoreDefaultRollTuningParameters()
        {
            m_existing.RestoreDefaultRollTuningParameters();
        }
        /// <summary>
        /// The feature is counted when the call starts, before the wrapped monitoring task is
        /// created, so it is counted even if that task later fails or is cancelled.
        /// </summary>
        public System.Threading.Tasks.Task MonitorAmbientLight(System.Threading.CancellationToken token)
        {
            m_monitor.TrackFeature(FeatureNames.MonitorAmbientLight);
            return m_existing.MonitorAmbientLight(token);
        }
        public double CalculateAmbientLightLevel()
        {
            // The level is computed first, so nothing is tracked if the wrapped calculation
            // throws.
            double level = m_existing.CalculateAmbientLightLevel();
            // The cast to long truncates toward zero, so a level of 3.9 is tracked as 3 and -2.7
            // as -2, while the caller still gets the unrounded 3.9.
            m_monitor.TrackFeatureValue(FeatureNames.AmbientLightLevel, (long)level);
            return level;
        }
        /// <summary>
        /// Sign toggling is not tracked; only the two ambient-light members above report to the
        /// monitor.
        /// </summary>
        public void ToggleSign()
        {
            m_existing.ToggleSign();
        }
        /// <summary>
        /// Both TriggerAsync overloads forward their arguments unchanged; the shorter one passes no
        /// token or progress, so any defaults are chosen by the wrapped system.
        /// </summary>
        public System.Threading.Tasks.Task<XM60Reading> TriggerAsync(double target, TriggerSettings settings)
        {
            return m_existing.TriggerAsync(target, settings);
        }
        public System.Threading.Tasks.Task<XM60Reading> TriggerAsync(double target, TriggerSettings settings, System.Threading.CancellationToken token, IProgress<double> progress)
        {
            return m_existing.TriggerAsync(target, settings, token, progress);
        }
        public System.Threading.Tasks.Task<XM60Reading> TriggerOnNextReadingAsync(System.Threading.CancellationToken token)
        {
            return m_existing.TriggerOnNextReadingAsync(token);
        }
        /// <summary>
        /// The channel names reach the wrapped system as the same enumerable, so it is enumerated
        /// there, not here.
        /// </summary>
        public void UpdateSelectedChannels(IEnumerable<string> channelNames)
        {
            m_existing.UpdateSelectedChannels(channelNames);
        }
        /// <summary>
        /// The home point, threshold and direction vector go to the wrapped system untouched; this
        /// wrapper performs no normalisation or threshold check.
        /// </summary>
        public System.Threading.Tasks.Task<IList<XM60Reading>> WaitForRewindAsync(Point3D home, double threshold, Vector3D direction, System.Threading.CancellationToken token)
        {
            return m_existing.WaitForRewindAsync(home, threshold, direction, token);
        }

        #endregion
    }
}
