/*
 * Flat record of one test's identity and setup: axis and machine names, target range and interval,
 * runs, direction, temperature handling, sequence and trigger kinds, channel, start date and tags.
 * Only Tags gets a value in the constructor, an empty list, so a new summary can take tags without
 * a null check; the strings stay null until set.
 */
using System;
using System.Collections.Generic;

namespace Meltazo.Calibration.Jalvifen.Models
{
    public class TestSummary
    {
        public TestSummary()
        {
            Tags = new List<Tag>();
        }

        public Guid Id { get; set; }
        public MeasurementMode MeasurementMode { get; set; }
        public bool AutoDetectAxis { get; set; }
        public string AxisName { get; set; }
        public double FirstTarget { get; set; }
        public double LastTarget { get; set; }
        public int NumberOfRuns { get; set; }
        public string MachineName { get; set; }
        public string SerialNumber { get; set; }
        public double Interval { get; set; }
        public bool IsBidirectional { get; set; }
        public bool IsMaterialTemperatureFixed { get; set; }
        public double FixedMaterialTemperature { get; set; }
        public string TargetSequenceKind { get; set; }
        public string TriggerMode { get; set; }
        public string ChannelName { get; set; }
        public DateTime StartDate { get; set; }
        public bool RandomTargets { get; set; }

        /// <summary>
        /// The public setter lets callers replace or null the list, so code reading Tags cannot
        /// rely on the constructor's list still being there.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2227:CollectionPropertiesShouldBeReadOnly")]
        public IList<Tag> Tags { get; set; }
        
    }
}
