/*
 * One flat row per test for listing, mapped onto TestSummariesView with Id as its key. Its
 * properties gather axis, machine, target range, run, temperature, trigger and channel values into
 * a single object. Tags is not mapped, so it stays the empty list made by the constructor unless
 * code fills it.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Jalvifen.Models
{
    public class TestSummary
    {
        public TestSummary() => Tags = new List<Tag>();

        public Guid Id { get; set; }

        public MeasurementMode MeasurementMode { get; set; }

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
        [SuppressMessage( "Microsoft.Usage" , "CA2227:CollectionPropertiesShouldBeReadOnly" )]
        public IList<Tag> Tags { get; set; }
    }
}
