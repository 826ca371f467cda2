using System;
using System.Collections.Generic;
using System.Xml.Serialization;

using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;

namespace Meltazo.Calibration.Valrevia.Meltazo.ViewModels
{
    /// <summary>
    /// Data for one printed report, written out by XmlSerializer; the lists start empty so a report
    /// with no entries still serializes.
    /// </summary>
    public class EvvaRelPrintModel : BasePrintModel
    {
        #region Constructors (1)

        public EvvaRelPrintModel()
            : base()
        {
            // Created here so callers can add entries without null checks; setting a list to null
            // drops its element from the XML.
            AnalysisFeatures = new List<FormattedReading>();
            EnvironmentCondition = new List<TestEnvironmentDataModel>();
            TestEquipment = new List<TestEquipmentPrintItem>();
        }

        #endregion Constructors

        #region Properties (10)

        /// <summary>
        /// Get or Set analysis unit.
        /// </summary>
        public string AnalysisUnit { get; set; }

        /// <summary>
        /// Get or Set analysis name.
        /// </summary>
        public string AnalysisName { get; set; }

        /// <summary>
        /// Gets or sets the list of test equipment and certificates.
        /// </summary>
        [XmlArray("TestEquipment")]
        [XmlArrayItem("TestEquipmentPrintItem")]
        public List<TestEquipmentPrintItem> TestEquipment { get; set; }

        /// <summary>
        /// Gets or sets an indication as to whether there is a comment.
        /// </summary>
        [XmlElement(Type = typeof(Boolean))]
        public Boolean CommentExistence { get; set; }

        /// <summary>
        /// Gets or sets a comment about the test in string format.
        /// </summary>
        [XmlElement(Type = typeof(String))]
        public string TestNotes { get; set; }

        /// <summary>
        /// Gets or sets prints the environment condition.
        /// </summary>
        [XmlElement(Type = typeof(TestEnvironmentDataModel))]
        public List<TestEnvironmentDataModel> EnvironmentCondition { get; set; }

        /// <summary>
        /// Gets or sets the analysis feature (results) of the test.
        /// </summary>
        [XmlElement(Type = typeof(FormattedReading))]
        public List<FormattedReading> AnalysisFeatures { get; set; }

        /// <summary>
        /// Gets or sets the date on which the test report is printed.
        /// </summary>
        public string PrintDate { get; set; }

        /// <summary>
        /// Gets or sets the name and version of the Calibration Test application that is used to perform the test.
        /// </summary>
        public string ApplicaitonNameVersion { get; set; }

        /// <summary>
        /// Gets or sets the analysis name, without value.
        /// </summary>
        public string SlopeRemoved { get; set; }

        #endregion Properties
    }
}
