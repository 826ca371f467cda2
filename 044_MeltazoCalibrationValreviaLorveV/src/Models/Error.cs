namespace Meltazo.Calibration.Valrevia.LorveVik.Models
{
    using System;
    using System.Diagnostics.CodeAnalysis;

    /// <summary>Error.</summary>
    /// <seealso cref="Meltazo.Calibration.Valrevia.LorveVik.Models.Identifiable" />
    [SuppressMessage("Microsoft.Naming", "CA1716:IdentifiersShouldNotMatchKeywords", MessageId = "Error")]
    public class Error : Identifiable
    {
        /// <summary>Initializes a new instance of the <see cref="Error" /> class.</summary>
        public Error()
        {
            // The timestamp uses local time at construction, not the time of measurement, unless
            // the caller overwrites it.
            this.Timestamp = DateTime.Now;
            // Status starts empty rather than null so it can be compared or displayed without a
            // null check.
            this.Status = String.Empty;
        }

        /// <summary>Gets or sets the channel information.</summary>
        /// <value> The channel information. </value>
        public ChannelInformation ChannelInformation { get; set; }

        /// <summary>Gets or sets a value indicating whether this instance is missed.</summary>
        /// <value> <c>true</c> if this instance is missed; otherwise, <c>false</c>. </value>
        public bool IsMissed { get; set; }

        /// <summary>Gets or sets the status.</summary>
        /// <value> The status. </value>
        public String Status { get; set; }

        /// <summary>Gets or sets the target.</summary>
        /// <value>The target.</value>
        public Target Target { get; set; }

        /// <summary>Gets or sets the timestamp.</summary>
        /// <value> The timestamp. </value>
        public DateTime Timestamp { get; set; }

        /// <summary>Gets or sets the value.</summary>
        /// <value>The value.</value>
        public Double Value { get; set; }
    }
}
