using System;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Jalvifen.Models
{
    /// <summary>
    /// Class that represents the errors that result from each target
    /// </summary>
    [SuppressMessage( "Microsoft.Naming" , "CA1716:IdentifiersShouldNotMatchKeywords" , MessageId = "Error" )]
    public class Error : Identifiable
    {
        /// <summary>Constructs a new error record.</summary>
        public Error() : base()
        {
            // Local time at construction, not at the moment of measurement, unless overwritten.
            Timestamp = DateTime.Now;
            // Status starts empty rather than null.
            Status = string.Empty;
        }
        /// <summary>Channel that the error was measured on.</summary>
        public ChannelInformation ChannelInformation { get; set; }
        /// <summary>Target that the error describes.</summary>
        public Target Target { get; set; }
        /// <summary>The error value in displacement.</summary>
        public double Value { get; set; }
        /// <summary>The status of the error.</summary>
        public string Status { get; set; }
        /// <summary>If the error was missed on the bi-directional run.</summary>
        public bool IsMissed { get; set; }
        /// <summary>Timestamp of the error.</summary>
        public DateTime Timestamp { get; set; }
    }
}
