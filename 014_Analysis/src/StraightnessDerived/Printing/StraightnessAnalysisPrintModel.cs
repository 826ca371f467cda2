/*
 * Holds one printable straightness result as a data object for XML serialization: the constructor
 * creates three empty lists so callers can add items at once. List properties marked with
 * XmlElement serialize as repeated elements with no wrapper. Scalar properties without attributes
 * use their own names as element names.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;

namespace StraightnessDerived.Printing
{
   public class StraightnessAnalysisPrintModel:BasePrintModel
    {
        public StraightnessAnalysisPrintModel()
        {
            // Setting all three lists here means a new model never exposes a null collection to
            // code that adds items.
            AnalysisFeatures=new List<FormattedReading>();
EnvironmentCondition=new List<TestEnvironmentDataModel>();
TestEquipment=new List<TestEquipmentPrintItem>();
        }

       public string AnalysisUnit { get; set; }
        public string AnalysisName { get; set; }
         /// <summary>
         /// XmlArray with XmlArrayItem writes one TestEquipment wrapper element, with one
         /// TestEquipmentPrintItem child for each entry.
         /// </summary>
         [XmlArray("TestEquipment")]
        [XmlArrayItem("TestEquipmentPrintItem")]
        public List<TestEquipmentPrintItem> TestEquipment { get; set; }

        [XmlElement(Type = typeof(TestEnvironmentDataModel))]
        public List<TestEnvironmentDataModel> EnvironmentCondition { get; set; }

        [XmlElement(Type = typeof(FormattedReading))]
        public List<FormattedReading> AnalysisFeatures { get; set; }
        [XmlElement(Type = typeof(Boolean))]
        public Boolean CommentExistence { get; set; }
        [XmlElement(Type =typeof(String))]
        public String TestNotes { get; set; }
        public string PrintDate { get; set; }
        public string ApplicaitonNameVersion { get; set; }
        public string SlopeRemoved { get; set; }
        public string ImagePath { get; set; }

        [XmlElement(Type = typeof(String))]
        public String FileName { get; set; }
        public string TestDocumentName { get; set; }
    }
}
