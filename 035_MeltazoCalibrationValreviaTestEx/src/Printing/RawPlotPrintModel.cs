/*
 * Carries the header and footer text, equipment list, environment conditions and notes for a raw
 * plot report, shaped for XmlSerializer.
 */
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Meltazo.Calibration.Valrevia.TestExplorer.Printing
{
    public class RawPlotPrintModel : BasePrintModel
    {

        /// <summary>
        /// Only TestEquipment is created here, so EnvironmentCondition stays null until a caller
        /// assigns it.
        /// </summary>
        public RawPlotPrintModel()
        {
            TestEquipment = new List<TestEquipmentPrintItem>();
        }

        public string AnalysisName { get; set; }

        public string AnalysisUnit { get; set; }

        public string ApplicaitonNameVersion { get; set; }

        [XmlElement(Type = typeof(bool))]
        public bool CommentExistence { get; set; }

        /// <summary>
        /// Entries are written inline as repeated EnvironmentCondition elements with no wrapper.
        /// </summary>
        [XmlElement(Type = typeof(TestEnvironmentDataModel))]
        public List<TestEnvironmentDataModel> EnvironmentCondition { get; set; }

        public string ImagePath { get; set; }

        public string PrintDate { get; set; }

        public string SlopeRemoved { get; set; }

        /// <summary>
        /// Gives a TestEquipment wrapper with one TestEquipmentPrintItem element per entry.
        /// </summary>
        [XmlArray("TestEquipment")]
        [XmlArrayItem("TestEquipmentPrintItem")]
        public List<TestEquipmentPrintItem> TestEquipment { get; set; }

        [XmlElement(Type = typeof(string))]
        public string TestNotes { get; set; }
    }
}
