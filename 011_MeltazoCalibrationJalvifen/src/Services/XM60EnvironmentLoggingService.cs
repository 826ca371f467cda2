using System;
using System.Diagnostics.CodeAnalysis;
using Meltazo.Calibration.Devices.XC;
using Meltazo.Calibration.Jalvifen.Models;
using Meltazo.Calibration.Jalvifen.Models.XC;
using Meltazo.Calibration.Jalvifen.Models.XM60;
using Meltazo.Calibration.Jalvifen.Properties;
using Meltazo.Calibration.Jalvifen.Services;
using Meltazo.Calibration.Sensors;

namespace Meltazo.Calibration.Jalvifen.Services
{
    /// <summary>
    /// Class representing an environment logging service.
    /// </summary>
    public class XM60EnvironmentLoggingService : EnvironmentLoggingService, IDisposable
    {
        /// <summary>
        /// Our XM-60 instrument
        /// </summary>
        private IXM60LaserSystem m_xm60;

        /// <summary>
        /// Our timer instance
        /// </summary>
        private ITimer m_timer;

        /// <summary>
        /// Constructor that takes required interfaces and objects
        /// </summary>
        /// <param name="weatherStation">Interface that represents our weatherstation</param>
        /// <param name="xm60">Our XM-60 instance</param>
        /// <param name="timer">Our timer</param>
        public XM60EnvironmentLoggingService(IDeviceService<IXCDevice> weatherStation, IXM60LaserSystem xm60, ITimer timer)
            : base(weatherStation)
        {
            Guard.ArgumentNotNull(xm60, "xm60");
            Guard.ArgumentNotNull(timer, "timer");

            m_xm60 = xm60;
            m_timer = timer;
        }

        /// <summary>
        /// Starts logging environmental readings.
        /// </summary>
        /// <param name="document">
        /// The document to write the readings to.
        /// </param>
        public override void StartLogging(TestDocument document)
        {
            // The base class must run first so the document is stored and the log is cleared
            // before these readings are added.
            base.StartLogging(document);

            // Get the first temperature reading immediately
            this.LogTemperatures(null);

            // The interval setting is in seconds and is clamped to 30–60. For example, 10 becomes
            // 30 and 90 becomes 60, then it is converted to ms (30 → 30000).
            int timerTicks = Settings.Default.XM60TemperatureLoggingTimeS;

            if (timerTicks > 60)
            {
                timerTicks = 60;
            }

            if (timerTicks < 30)
            {
                timerTicks = 30;
            }

            timerTicks *= 1000;

            // The due time and the period are the same, because the first reading was already
            // logged above.
            this.m_timer.Start(LogTemperatures, null, timerTicks, timerTicks);
        }

        /// <summary>
        /// Stops logging environmental readings.
        /// </summary>
        public override void StopLogging()
        {
            // The timer is stopped after the base class, so a tick that is already running can
            // still add readings after IsLogging becomes false.
            base.StopLogging();

            this.m_timer.Stop();
        }

        /// <summary>
        /// Method for timer callback that polls the temperatures from XM=60 and writes them to a log
        /// </summary>
        /// <param name="state">State is null</param>
        private void LogTemperatures(object state)
        {
            // This callback runs on the timer's thread and adds to the document's list with no
            // locking.
            var launchTemperature = this.m_xm60.LaunchTemperature;
            var launchConditionReading = new SensorReading("XM60LaunchTemperature", launchTemperature, SensorStatus.Ok, "Celsius");

            var receiverTemperature = this.m_xm60.ReceiverTemperature;
            var receiverConditionReading = new SensorReading("XM60ReceiverTemperature", receiverTemperature, SensorStatus.Ok, "Celsius");

            this.EnvironmentalLog.Add(new EnvironmentalReading(launchConditionReading));
            this.EnvironmentalLog.Add(new EnvironmentalReading(receiverConditionReading));
        }

        /// <summary>
        /// Clean up resources
        /// </summary>
        public void Dispose()
        {
            this.Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// Dispose implementation with bool
        /// </summary>
        /// <param name="disposing">True indicates we're disposing</param>
        private void Dispose(bool disposing)
        {
            if (disposing)
            {
                ((IDisposable)this.m_timer).Dispose();
            }
        }
    }
}
