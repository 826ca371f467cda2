/*
 * A lightweight summary of one test, identified by a Guid through IIdentifyable. It records the
 * machine, axis, operator, date and run and target counts, plus user tag, system tag and channel
 * name sequences. All members are plain settable properties, so the sequences stay null unless
 * whoever builds the header assigns them.
 */
using System;
using System.Collections.Generic;
using Meltazo.Calibration.Valrevia.Model.Interface;

namespace Meltazo.Calibration.Valrevia.Infrastructure.DataAccess
{
    public class TestHeader : IIdentifyable
    {
        public string AxisUnderTest { get; set; }

        public DateTime Date { get; set; }

        public Guid Id { get; set; }

        public bool IsBidirectional { get; set; }

        public string MachineName { get; set; }

        public string MachineSerial { get; set; }

        public string Name { get; set; }

        public string Operator { get; set; }

        public IEnumerable<string> Tags { get; set; }

        public IEnumerable<string> SystemTags { get; set; }

        public IEnumerable<string> Channels { get; set; }

        public int NumberOfRuns { get; set; }

        public int NumberOfTargets { get; set; }
    }
}
