using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using Meltazo.Calibration.Devices.XC;
using Meltazo.Calibration.Jalvifen.Models;
using Meltazo.Calibration.Jalvifen.Models.XC;
using Meltazo.Calibration.Jalvifen.Properties;

namespace Meltazo.Calibration.Jalvifen.Services
{
    /// <summary>
    /// Class representing an environment logging service.
    /// </summary>
    public class EnvironmentLoggingService : IEnvironmentLoggingService
    {
        /// <summary>
        /// Indicates if this job is currently logging.
        /// </summary>
        public bool IsLogging { get; private set; }

        /// <summary>
        /// Our event to notify that we have started and ended logging.
        /// </summary>
        public event EventHandler LoggingSwitch = (a, b) => { };

        /// <summary>
        /// The weather station where XC sensors can be read from.
        /// </summary>
        private IDeviceService<IXCDevice> m_instrument;

        /// <summary>
        /// The curent weather station.
        /// </summary>
        private IXCDevice m_weatherStation;

        /// <summary>
        /// Holds the current document we wish to record the environmental readings to.
        /// </summary>
        private TestDocument m_currentDocument;

        /// <summary>
        /// Iitialises a new instance of the <see cref="EnvironmentLoggingService"/> class.
        /// </summary>
        /// <param name="instrument">
        /// An object that implements IDeviceService of IXCDevice
        /// </param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public EnvironmentLoggingService(IDeviceService<IXCDevice> instrument)
        {
            Guard.ArgumentNotNull(instrument, "instrument");

            m_instrument = instrument;
            // The station can be null here, and IsReady and the hook methods allow for that.
            m_weatherStation = m_instrument.Current;
            m_instrument.CurrentChanged += new EventHandler(this.m_weatherStationService_CurrentChanged);
        }

        /// <summary>
        /// Handles the case for where the weather station has changed
        /// </summary>
        /// <param name="sender">The object that raised the event</param>
        /// <param name="e">Event arguments</param>
        private void m_weatherStationService_CurrentChanged(object sender, EventArgs e)
        {
            // Handlers are detached from the old station before it is replaced, so readings from
            // the old device stop. They are reattached only while logging.
            this.UnhookHandlers();

            m_weatherStation = m_instrument.Current;

            if (this.IsLogging)
            {
                this.HookupHandlers();
            }
        }

        /// <summary>
        /// Unhooks the handlers from the weather station.
        /// </summary>
        private void UnhookHandlers()
        {
            if (m_weatherStation != null)
            {
                m_weatherStation.SensorUpdated -= this.m_weatherStation_SensorUpdated;
            }
        }

        /// <summary>
        /// Hooks up handlers for the weather station.
        /// </summary>
        private void HookupHandlers()
        {
            if (m_weatherStation != null)
            {
                m_weatherStation.SensorUpdated += this.m_weatherStation_SensorUpdated;
            }
        }

        /// <summary>
        /// Event handler for when a sensor on the XC has been updated.
        /// </summary>
        /// <param name="sender">Event sender</param>
        /// <param name="e">Event arguments</param>
        private void m_weatherStation_SensorUpdated(object sender, SensorUpdatedEventArgs e)
        {
            // This guards against readings that arrive after StopLogging.
            if (this.IsLogging)
            {
                var reading = new EnvironmentalReading(e.Reading);
                this.EnvironmentalLog.Add(reading);
            }
        }

        /// <summary>
        /// Gets the current environmental log collection.
        /// </summary>
        protected IList<EnvironmentalReading> EnvironmentalLog
        {
            get
            {
                // This throws a NullReferenceException until StartLogging has supplied a document.
                return m_currentDocument.EnvironmentalLog;
            }
        }

        /// <summary>
        /// Starts logging environmental readings.
        /// </summary>
        /// <param name="document">
        /// The document to write the readings to.
        /// </param>
        public virtual void StartLogging(TestDocument document)
        {
            // store the document we need to populate
            m_currentDocument = document;

            this.IsLogging = true;

            // Clear them out
            this.EnvironmentalLog.Clear();
            
            // Get the latest values
            if (this.IsReady)
            {
                // If the station is not connected, nothing is hooked. A later CurrentChanged hooks
                // the new station because IsLogging is already true.
                this.HookupHandlers();

                // This writes one snapshot of every sensor so the log has a starting value before
                // any updates arrive.
                this.EnvironmentalLog.Add(new EnvironmentalReading(m_weatherStation.AirTemperature));
                this.EnvironmentalLog.Add(new EnvironmentalReading(m_weatherStation.AirPressure));
                this.EnvironmentalLog.Add(new EnvironmentalReading(m_weatherStation.AirHumidity));
                this.EnvironmentalLog.Add(new EnvironmentalReading(m_weatherStation.MaterialTemperature1));
                this.EnvironmentalLog.Add(new EnvironmentalReading(m_weatherStation.MaterialTemperature2));
                this.EnvironmentalLog.Add(new EnvironmentalReading(m_weatherStation.MaterialTemperature3));
            }

            
            // Raise an event indicating logging state has changed.
            this.LoggingSwitch(this, EventArgs.Empty);
        }

        /// <summary>
        /// Stops logging environmental readings.
        /// </summary>
        public virtual void StopLogging()
        {
            this.IsLogging = false;
            this.UnhookHandlers();

            // Raise an event indicating logging state has changed.
            this.LoggingSwitch(this, EventArgs.Empty);
        }

        /// <summary>
        /// Determines if the service is ready to log.
        /// </summary>
        /// <value>True if ready, false otherwise.</value>
        public bool IsReady
        {
            get
            {
                return (m_weatherStation != null && m_weatherStation.ConnectionStatus == Meltazo.Calibration.ConnectionStatus.Connected);
            }
        }
    }
}
