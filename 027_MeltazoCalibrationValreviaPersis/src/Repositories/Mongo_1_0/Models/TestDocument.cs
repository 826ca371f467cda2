namespace Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models {
    using System;
    using System.Collections.Generic;
    using System.ComponentModel.DataAnnotations.Schema;
    using System.Diagnostics.CodeAnalysis;
    using Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models.XM60;

    /// <summary>
    /// Represents a calibration test result as stored in a document store that can be replayed.
    /// </summary>
    public class TestDocument : Identifiable {

        /// <summary>
        /// Initializes a new instance of <see cref="TestDocument"/> class.
        /// </summary>
        public TestDocument() {
            // The start date defaults to local construction time. Every collection is created
            // here, so none is null after construction, though ChannelInformation has a public
            // setter and can be replaced with null.
            this.StartDate = DateTime.Now;
            this.Tags = new List<Tag>();
            this.Errors = new List<Error>();
            this.EnvironmentalLog = new List<EnvironmentalReading>();
            this.EquipmentList = new List<EquipmentItem>();
            this.ChannelInformation = new List<ChannelInformation>();
        }
        #region Properties
        /// <summary>
        /// Gets the tags.
        /// </summary>
        public IList<Tag> Tags { get; private set; }

        /// <summary>
        /// Gets an error log for the test.
        /// </summary>
        public IList<Error> Errors { get; private set; }

        /// <summary>
        /// Gets the environmental log for the test.
        /// </summary>
        public IList<EnvironmentalReading> EnvironmentalLog { get; private set; }

        /// <summary>
        /// Gets or sets the test method this data-set is associated with.
        /// </summary>
        public TestMethod TestMethod { get; set; }

        /// <summary>
        /// Gets or sets the start date of the test (see NMD for end date).
        /// </summary>
        public DateTime StartDate { get; set; }

        /// <summary>
        /// Gets or sets general information about the test.
        /// </summary>
        public TestInfo TestInfo { get; set; }

        /// <summary>
        /// Gets the list of equipment items that were used.
        /// </summary>
        public IList<EquipmentItem> EquipmentList { get; private set; }

        /// <summary>
        /// Gets or sets the software used to generate this data.
        /// </summary>
        public SoftwareRecord SoftwareRecord { get; set; }

        /// <summary>
        /// Gets or sets the machine that was tested.
        /// </summary>
        public MachineDefinition MachineDefinition { get; set; }

        /// <summary>
        /// Gets or sets the XM60 specific information.
        /// </summary>
        public XM60AlignmentRecord AlignmentRecord { get; set; }

        /// <summary>
        /// Gets or sets the axis names and orientation information
        /// from XM60.
        /// </summary>
        /// <remarks>
        /// <para>
        /// This contains axis name, X vector, Y vector, and 
        /// Z vector.
        /// </para>
        /// <para>
        /// We can't store this information in the same way as the
        /// original test data model because the document store that
        /// we're using requires a structured list rather than an
        /// opaque key.
        /// </para>
        /// </remarks>
        public string OrientationRecord { get; set; }

        /// <summary>
        /// Channel information for the device under test.
        /// </summary>
        public List<ChannelInformation> ChannelInformation { get; set; }
        #endregion
    }
}
