/*
 * Surfaces a laser system's connection state, serial number, model, error status and calibration
 * state for binding, and keeps them current from the laser's own events and from a
 * calibration-notification event. The constructor puts the laser into linear mode, subscribes to
 * that event, attaches the laser handlers and then works out the calibration status once. The
 * laser handlers raise their property-change notifications through the synchronization context
 * captured in the constructor. A connection change also publishes a device-changed event. Defining
 * CODE_ANALYSIS keeps the SuppressMessage attributes below, which are conditional on that symbol.
 */
#define CODE_ANALYSIS

using Microsoft.Practices.Prism.PubSubEvents;
using Meltazo.Calibration.Jalvifen.Api;
using Meltazo.Calibration.Jalvifen.Infrastructure;
using Meltazo.Calibration.Jalvifen.Models;
using Meltazo.Calibration.Jalvifen.Properties;
using Meltazo.Calibration.Laser;
using System;
using System.Diagnostics.CodeAnalysis;
using System.Threading;

namespace Meltazo.Calibration.Jalvifen.ViewModels
{
    public class MonitorXLViewModel : ViewModelBase
    {
        #region Members

        /// <summary>
        /// Holds the constructor thread's context; every laser event handler posts its
        /// notifications through it.
        /// </summary>
        private SynchronizationContext m_context;
        private IEventAggregator m_eventAggregator;
        private IXLLaserSystem m_laserSystem;

        private CalibrationStatus m_calibrationStatus;
        private DateTime m_calibrationDate;

        #endregion Members

        #region Properties

        public ConnectionStatus ConnectionStatus
        {
            get
            {
                return m_laserSystem.ConnectionStatus;
            }
        }

        public string SerialNumber
        {
            get
            {
                return m_laserSystem.SerialNumber;
            }
        }

        public string ModelName
        {
            get
            {
                // When the laser reports no model, the name depends on the build: a lite build
                // shows "XL-30", any other shows "XL-80".
                return string.IsNullOrEmpty(m_laserSystem.Model) ? (Bootstrapper.IsLiteVersion() ? "XL-30" : "XL-80") : m_laserSystem.Model;
            }
        }

        public CalibrationStatus CalibrationStatus
        {
            get
            {
                return m_calibrationStatus;
            }
            set
            {
                m_calibrationStatus = value;
                RaisePropertyChanged(nameof(CalibrationStatus));
            }
        }

        public DateTime CalibrationDate
        {
            get
            {
                return m_calibrationDate;
            }
            set
            {
                m_calibrationDate = value;
                RaisePropertyChanged(nameof(CalibrationDate));
                // The due date is computed from this date, so it is re-announced here as well.
                RaisePropertyChanged(nameof(CalibrationDueDate));
            }
        }

        public DateTime CalibrationDueDate
        {
            get
            {
                // Mirrors the three-year interval used by CheckCalibrationStatus.
                return CalibrationDate.AddYears(3);
            }
        }

        public LaserErrorStatus LaserErrorStatus
        {
            get
            {
                return m_laserSystem.LaserErrorStatus;
            }
        }

        #endregion Properties

        #region ~Ctor

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "1")]
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "3")]
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "2")]
        public MonitorXLViewModel(IXLLaserSystem laserSystem, IEventAggregator eventAggregator)
        {
            Guard.ArgumentNotNull(laserSystem, nameof(laserSystem));
            Guard.ArgumentNotNull(eventAggregator, nameof(eventAggregator));

            m_context = SynchronizationContext.Current;
            m_laserSystem = laserSystem;
            m_eventAggregator = eventAggregator;
            // Runs before the handlers are attached, so events raised by the mode change reach no
            // handler here.
            m_laserSystem.ChangeMeasurementMode(MeasurementMode.Linear);

            m_eventAggregator.GetEvent<CalibrationNotificationChangedEvent>()
                             .Subscribe(HandleCalibrationNotificaitonChanged);

            HookupHandlers();

            CheckCalibrationStatus();
        }

        void HandleCalibrationNotificaitonChanged(EventArgs obj)
        {
            CheckCalibrationStatus();
        }

        void XL80ConnectionStatusChanged(object sender, ConnectionStatusChangedEventArgs e)
        {
            // The posted work runs later on the captured context, while the publish below runs at
            // once on the thread that raised the event.
            m_context.Post(x =>
            {
                RaisePropertyChanged(nameof(ConnectionStatus));

                // Serial number and model are refreshed only once the connection attempt has
                // settled.
                if (ConnectionStatus != ConnectionStatus.Attempting)
                {
                    RaisePropertyChanged(nameof(SerialNumber));
                    RaisePropertyChanged(nameof(ModelName));
                }

                CheckCalibrationStatus();
            }, null);

            m_eventAggregator.GetEvent<DeviceChangedEvent>()
                             .Publish(EventArgs.Empty);
        }

        #endregion ~Ctor

        #region Private Methods

        void XL80_LatestReadingUpdated(object sender, EventArgs e)
        {
            m_context.Post(x =>
            {
                RaisePropertyChanged(nameof(LaserErrorStatus));
            }, null);
        }

        void CheckCalibrationStatus()
        {
            if (Settings.Default.DisplayCalibrationNotifications)
            {
                // Only a connected or errored laser is given a calibration state; any other
                // connection state gives None.
                if (m_laserSystem.ConnectionStatus == ConnectionStatus.Connected ||
                    m_laserSystem.ConnectionStatus == ConnectionStatus.Error)
                {
                    var calibrationDate = m_laserSystem.CalibrationDate;
                    var dueDate = calibrationDate.AddYears(3);
                    // With a 30-day notification period, a due date already passed gives Expired,
                    // one 10 days ahead gives CalibrationDue, and one 40 days ahead gives
                    // Calibrated.
                    if (dueDate <= DateTime.Now)
                    {
                        CalibrationStatus = CalibrationStatus.Expired;
                    }
                    else if (dueDate > DateTime.Now &&
                             dueDate <= DateTime.Now.AddDays(Settings.Default.CalibrationNotificationPeriod))
                    {
                        CalibrationStatus = CalibrationStatus.CalibrationDue;
                    }
                    else
                    {
                        CalibrationStatus = CalibrationStatus.Calibrated;
                    }

                    // Runs only on this branch, so in the other branches CalibrationDate keeps its
                    // last value while the status shows None.
                    CalibrationDate = m_laserSystem.CalibrationDate;
                }
                else
                {
                    CalibrationStatus = CalibrationStatus.None;
                }
            }
            else
            {
                // With notifications turned off in the settings, the status is None whatever the
                // laser reports.
                CalibrationStatus = CalibrationStatus.None;
            }
        }

        void HookupHandlers()
        {
            m_laserSystem.ConnectionStatusChanged += XL80ConnectionStatusChanged;
            m_laserSystem.LatestReadingUpdated += XL80_LatestReadingUpdated;
        }

        #endregion Private Methods
    }
}
