namespace Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models {
    using System;
    using System.Diagnostics.CodeAnalysis;


    /// <summary>
    /// Represents a test Error.
    /// </summary>
    [SuppressMessage("Microsoft.Naming", "CA1716:IdentifiersShouldNotMatchKeywords", MessageId = "Error")]
    public class Error {

        /// <summary>
        /// Initializes a new instance of <see cref="Error"/> class.
        /// </summary>
        public Error() {
            // The local time at construction is set as a default. Status starts empty rather than
            // null, while ChannelInformation and Target stay null until set.
            this.Timestamp = DateTime.Now;
            this.Status = String.Empty;
        }

        /// <summary>
        /// Gets or sets the channel information for the device under test
        /// </summary>
        public ChannelInformation ChannelInformation { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether the value was missed.
        /// </summary>
        public bool IsMissed { get; set; }

        /// <summary>
        /// Gets or sets the status of the device under test.
        /// </summary>
        public string Status { get; set; }

        /// <summary>
        /// Gets or sets the target.
        /// </summary>
        public Target Target { get; set; }

        /// <summary>
        /// Gets or sets the timestamp.
        /// </summary>
        public DateTime Timestamp { get; set; }

        /// <summary>
        /// Gets or sets the value.
        /// </summary>
        public double Value { get; set; }
    }
}
