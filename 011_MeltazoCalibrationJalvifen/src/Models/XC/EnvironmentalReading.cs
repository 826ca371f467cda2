using Meltazo.Calibration.Sensors;
using System;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Jalvifen.Models.XC
{
    /// <summary>
    /// Stores an environmental reading at a particular time.
    /// </summary>
    public class EnvironmentalReading 
    {
        /// <summary>
        /// The timestamp for the reading.
        /// </summary>
        public DateTime Timestamp { get; set; }

        /// <summary>
        /// The status of the reading.
        /// </summary>
        public int Status { get; set; }

        /// <summary>
        /// The name of the sensor which took the reading.
        /// </summary>
        public string SensorName { get; set; }

        /// <summary>
        /// The unit the sensor is measuring.
        /// </summary>
        public string Unit { get; set; }

        /// <summary>
        /// The value measured by the sensor.
        /// </summary>
        public double Value { get; set; }

        /// <summary>
        /// Constructs a new instance of the environmental reading class.
        /// </summary>
        public EnvironmentalReading()
        {
        }

        /// <summary>
        /// Constructs a new instance of the environmental reading class.
        /// </summary>
        /// <param name="reading">The sensor reading to base the new instance on.</param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public EnvironmentalReading(SensorReading reading)
        {
            Guard.ArgumentNotNull(reading, "reading");
            // Time of copying, not of the sensor reading, is recorded.
            Timestamp = DateTime.Now;
            Status = reading.Status;
            SensorName = reading.SensorName;
            Unit = reading.Unit;
            // The sensor's ValueOf becomes Value here.
            Value = reading.ValueOf;
        }
    }
}
