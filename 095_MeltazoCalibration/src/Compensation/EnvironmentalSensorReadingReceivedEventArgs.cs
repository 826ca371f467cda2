using System;
using Meltazo.Calibration.Compensation;

namespace Meltazo.Calibration.Compensation
{
    /// <summary>
    /// Provides data for the <see cref="WeatherStation.SensorReadingReceived"/> event.
    /// </summary>
    public class EnvironmentalSensorReadingReceivedEventArgs : EventArgs
    {
        /// <summary>
        /// Initializes a new instance of the
        /// <see cref="EnvironmentalSensorReadingReceivedEventArgs"/> with the
        /// given updated sensor.
        /// </summary>
        /// <param name="sensor">The <see cref="EnvironmentalSensor"/> after it has been
        /// updated with a new reading.</param>
        public EnvironmentalSensorReadingReceivedEventArgs(EnvironmentalSensor sensor)
        {
            // Holds the sensor object itself, so its reading may have changed again when a handler
            // reads it.
            m_sensor = sensor;
        }

        /// <summary>
        /// Gets the <see cref="EnvironmentalSensor"/> after it has been updated with
        /// a new reading.
        /// </summary>        
        public EnvironmentalSensor Sensor
        {
            get
            {
                return m_sensor;
            }
        }

        private EnvironmentalSensor m_sensor;
    }
}
