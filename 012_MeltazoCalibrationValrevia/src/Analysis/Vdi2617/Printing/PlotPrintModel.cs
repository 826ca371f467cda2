/*
 * Holds the values printed on a VDI 2617 report, shaped for XmlSerializer by its attributes.
 */
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Meltazo.Calibration.Valrevia.Analysis.Vdi2617.Printing
{
    public class PlotPrintModel : BasePrintModel
    {
        /// <summary>
        /// Only the three lists are created here, so they are never null after construction; the
        /// string properties start null.
        /// </summary>
        public PlotPrintModel()
        {
            AnalysisFeatures = new List<FormattedReading>();
            EnvironmentCondition = new List<TestEnvironmentDataModel>();
            TestEquipment =  new List<TestEquipmentPrintItem>();
        }

        public string AnalysisUnit{get;set;}
        public string AnalysisName{get;set;}

        /// <summary>
        /// Serializes as one TestEquipment element wrapping one TestEquipmentPrintItem element per
        /// item.
        /// </summary>
        [XmlArray("TestEquipment")]
        [XmlArrayItem("TestEquipmentPrintItem")]
        public List<TestEquipmentPrintItem> TestEquipment { get; set; }

        [XmlElement(Type = typeof(bool))]
        public bool CommentExistence { get; set; }

        [XmlElement(Type = typeof(string))]
        public string TestNotes { get; set; } 

        /// <summary>
        /// XmlElement on a list writes each item as a sibling element with no wrapping element, as
        /// for AnalysisFeatures too.
        /// </summary>
        [XmlElement(Type = typeof(TestEnvironmentDataModel))]
        public List<TestEnvironmentDataModel> EnvironmentCondition { get; set; }

        [XmlElement(Type = typeof(FormattedReading))]
        public List<FormattedReading> AnalysisFeatures { get; set; }

        public string SlopeRemoved { get; set; }
    }
}
