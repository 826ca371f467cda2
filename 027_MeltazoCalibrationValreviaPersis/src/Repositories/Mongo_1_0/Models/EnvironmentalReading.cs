namespace Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models {
    using System;
    using System.Diagnostics.CodeAnalysis;
    using Microsoft.Practices.Unity.Utility;


    /// <summary>
    /// Represents an environmental sensor reading.
    /// </summary>
    public class EnvironmentalReading {
        #region Constructors

        /// <summary>
        /// Initializes a new instance of <see cref="EnvironmentalReading"/> class.
        /// </summary>
        public EnvironmentalReading() {
        }

        /// <summary>
        /// Initializes a new instance of <see cref="EnvironmentalReading"/> class.
        /// </summary>
        /// <param name="reading">
        /// The sensor reading.
        /// </param>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public EnvironmentalReading(SensorReading reading) {
            Guard.ArgumentNotNull(reading, "reading");

            // The time is taken when this object is constructed, not from the sensor reading, and
            // it is local time rather than UTC.
            this.Timestamp = DateTime.Now;
            this.Status = reading.Status;
            this.SensorName = reading.SensorName;
            this.Unit = reading.Unit;
            // Status and value are copied as-is. A non-zero status, which marks a bad reading, is
            // kept and not filtered out.
            this.Value = reading.ValueOf;
        }
        #endregion

        #region Properties
        /// <summary>
        /// Gets or sets the sensor name.
        /// </summary>
        public string SensorName { get; set; }

        /// <summary>
        /// Gets or sets the status of the reading.
        /// </summary>
        public int Status { get; set; }

        /// <summary>
        /// Gets or sets the time that the reading was taken.
        /// </summary>
        public DateTime Timestamp { get; set; }

        /// <summary>
        /// Gets or sets the units for the value.
        /// </summary>
        public string Unit { get; set; }

        /// <summary>
        /// Gets or sets the reading value.
        /// </summary>
        public double Value { get; set; }
       #endregion
    }
}
