using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Jalvifen.Models
{
    /// <summary>
    /// A model that contains the data for a single test
    /// </summary>
    public class TestDocument : Identifiable
    {
        /// <summary>Constructs a new TestDocument.</summary>
        public TestDocument() : base()
        {
            // Local time at construction, unless overwritten.
            StartDate = DateTime.Now;

            // All collections are created here and have no public setters, so they are never null.
            Tags = new List<Tag>();
            Errors = new List<Error>();
            EnvironmentalLog = new List<EnvironmentalReading>();
            EquipmentList = new List<EquipmentItem>();
        }

        /// <summary>
        /// Many-to-many with Tag.TestDocuments.
        /// </summary>
        public IList<Tag> Tags { get; private set; }

        /// <summary>The errors that we have measured from this test.</summary>
        public IList<Error> Errors { get; private set; }

        /// <summary>Environmental logging for the test.</summary>
        public IList<EnvironmentalReading> EnvironmentalLog { get; private set; }

        /// <summary>The test detail that have measured.</summary>
        public TestMethod TestMethod { get; set; }

        /// <summary>The date the test started</summary>
        public DateTime StartDate { get; set; }

        /// <summary>The information about the test.</summary>
        public TestInfo TestInfo { get; set; }

        public IList<EquipmentItem> EquipmentList { get; private set; }

        public SoftwareRecord SoftwareRecord { get; set; }

        public MachineDefinition MachineDefinition { get; set; }

        /// <summary>
        /// An optional alignment snapshot taken for the test.
        /// </summary>
        public XM60AlignmentRecord AlignmentRecord { get; set; }

        public string OrientationRecord { get; set; }
    }
}
