/*
 * Carries the test conditions of a run as plain data for printing, extends BasePrintModel, and is
 * laid out for XmlSerializer. Times, dates and SlopeRemoved are held as ready-made strings, so any
 * formatting happens where the object is filled.
 */
namespace Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels
{
    using System.Collections.Generic;
    using System.Xml.Serialization;
    using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;

    public class TestConditionPrinting : BasePrintModel
    {        
        public TestConditionPrinting()
        {
            // Both lists start empty so callers can add items at once, and an unfilled object is
            // written with empty wrapper elements instead of having them omitted as null lists
            // would be.
            this.EnvironmentCondition = new List<TestEnvironmentDataModel>();
            this.TestEquipment = new List<TestEquipmentPrintItem>();
        }

        public string AnalysisUnit
        {
            get;
            set;
        }

        public string AnalysisName
        {
            get;
            set;
        }
        
        /// <summary>
        /// XmlArray names the wrapper element and XmlArrayItem names the element written for each
        /// entry.
        /// </summary>
        [XmlArray("TestEquipment")]
        [XmlArrayItem("TestEquipmentPrintItem")]
        public List<TestEquipmentPrintItem> TestEquipment
        {
            get;
            set;
        }

        public string StartTime
        {
            get;
            set;
        }

        public string EndTime
        {
            get;
            set;
        }
        
        [XmlArray("EnvironmentCondition")]
        [XmlArrayItem("TestEnvironmentDataModel")]
        public List<TestEnvironmentDataModel> EnvironmentCondition
        {
            get;
            set;
        }        

        public string PrintDate
        {
            get;
            set;
        }

        public string ApplicaitonNameVersion
        {
            get;
            set;
        }

        public string SlopeRemoved
        {
            get;
            set;
        }        
    }
}
