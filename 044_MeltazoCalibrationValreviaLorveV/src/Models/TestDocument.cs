namespace Meltazo.Calibration.Valrevia.LorveVik.Models
{
    using System;
    using System.Collections.Generic;
    using Meltazo.Calibration.Valrevia.LorveVik.Models.XM60;

    /// <summary>TestDocument</summary>
    /// <seealso cref="Meltazo.Calibration.Valrevia.LorveVik.Models.Identifiable" />
    public class TestDocument : Identifiable
    {
        /// <summary>The errors</summary>
        private List<Error> m_errors;

        /// <summary>The tags</summary>
        private List<Tag> m_tags;

        /// <summary>The equipment list</summary>
        private List<EquipmentItem> m_equipmentList;

        /// <summary>The environmental log</summary>
        private List<EnvironmentalReading> m_environmentalLog;


        /// <summary>Initializes a new instance of the <see cref="TestDocument"/> class.</summary>
        public TestDocument()
        {
            // Every collection is created in the constructor and exposed only through getters, so
            // they are never null and are changed in place.
            this.m_errors = new List<Error>();
            this.m_tags = new List<Tag>();
            this.m_environmentalLog = new List<EnvironmentalReading>();
            // The start date defaults to local time at construction; loading from storage
            // overwrites it.
            this.StartDate = DateTime.Now;
            this.m_equipmentList = new List<EquipmentItem>();
        }

        /// <summary>Gets the environmental log.</summary>
        /// <value>
        /// The environmental log.
        /// </value>
        public IList<EnvironmentalReading> EnvironmentalLog
        {
            get
            {
                return this.m_environmentalLog;
            }
        }

        /// <summary>Gets the equipment list.</summary>
        /// <value>
        /// The equipment list.
        /// </value>
        public IList<EquipmentItem> EquipmentList
        {
            get
            {
                return this.m_equipmentList;
            }
        }

        /// <summary>Gets the errors.</summary>
        /// <value>
        /// The errors.
        /// </value>
        public IList<Error> Errors
        {
            get
            {
                return this.m_errors;
            }
        }

        /// <summary>Gets or sets the machine definition.</summary>
        /// <value>
        /// The machine definition.
        /// </value>
        public MachineDefinition MachineDefinition { get; set; }

        /// <summary>Gets or sets the software record.</summary>
        /// <value>
        /// The software record.
        /// </value>
        public SoftwareRecord SoftwareRecord { get; set; }

        /// <summary>Gets or sets the start date.</summary>
        /// <value>
        /// The start date.
        /// </value>
        public DateTime StartDate { get; set; }

        /// <summary>Gets the tags.</summary>
        /// <value>
        /// The tags.
        /// </value>
        public IList<Tag> Tags
        {
            get
            {
                return this.m_tags;
            }
        }

        /// <summary>Gets or sets the test information.</summary>
        /// <value>
        /// The test information.
        /// </value>
        public TestInfo TestInfo { get; set; }

        /// <summary>Gets or sets the test method.</summary>
        /// <value>
        /// The test method.
        /// </value>
        public TestMethod TestMethod { get; set; }

        /// <summary>Gets or sets the datum trigger record.</summary>
        /// <value>
        /// The datum trigger record.
        /// </value>
        public DatumRecord DatumRecord { get; set; }

        /// <summary>Gets or sets the XM-60 preset record.</summary>
        /// <value>
        /// The XM-60 preset record (for the XM-60 laser head only).
        /// </value>
        public XM60.XM60PresetRecord PresetRecord { get; set; }
    }
}
