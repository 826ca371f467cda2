using System;
using System.Diagnostics.CodeAnalysis;
namespace Meltazo.Calibration.Jalvifen.Models
{
    /// <summary>
    /// Defines the machine error.
    /// </summary>
    [SuppressMessage("Microsoft.Naming", "CA1716:IdentifiersShouldNotMatchKeywords", MessageId = "Error")]
    public class Error
    {
        /// <summary>
        /// Creates an instance of the error class.
        /// </summary>
        public Error()
        {
            // Stamped with local time at construction, not when the value is measured; a
            // deserializer may overwrite it.
            Timestamp = DateTime.Now;
            // Starts empty rather than null so callers can read Status without a null check.
            Status = string.Empty;
        }

        /// <summary>
        /// Gets or sets the channel information for the error
        /// </summary>
        public ChannelInformation ChannelInformation { get; set; }

        /// <summary>
        /// Gets or sets the target information for the error
        /// </summary>
        public Target Target { get; set; }

        /// <summary>
        /// Gets or sets the value of the error in the laser units.
        /// </summary>
        public double Value { get; set; }

        /// <summary>
        /// Gets or sets any status information for the error.
        /// </summary>
        public string Status { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether the target was missed.
        /// </summary>
        public bool IsMissed { get; set; }

        /// <summary>
        /// Timestamp for when the error was recorded.
        /// </summary>
        public DateTime Timestamp { get; set; }
    }
}
