/*
 * Carries what a raw statistics report prints: analysis and target labels, equipment, run count,
 * section count, result sets, environment conditions and notes, shaped for XmlSerializer. The
 * constructor makes the three lists empty so callers can fill them directly. MaxTableInPagevalue
 * stores a derived tables-per-page figure instead of the value assigned to it.
 */
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Meltazo.Calibration.Valrevia.TestExplorer.Printing
{
   public class RawStatisticsPrintModel: BasePrintModel
    {
       private int m_maxTableInPagevalue;
       /// <summary>
       /// Pre-creating the lists lets callers add items without null checks and keeps empty lists
       /// serializable.
       /// </summary>
       public RawStatisticsPrintModel()
        {
            TestEquipment = new List<TestEquipmentPrintItem>();
            
            ResultSet = new List<Results7Set>();
            EnvironmentCondition = new List<TestEnvironmentDataModel>();
        }

       public string AnalysisUnit { get; set; }

       public string AnalysisUnitName { get; set; }

       public string AnalysisName { get; set; }

        [XmlArray("TestEquipment")]
        [XmlArrayItem("TestEquipmentPrintItem")]
        public List<TestEquipmentPrintItem> TestEquipment { get; set; }
        
        public string TargetInfo { get; set; }
        
        public int NumberOfRuns { get; set; }

        public int Sections { get; set; }

        public bool IsActualPositionIncluded { get; set; }
        
        public string TargetUnit { get; set; }
        
        /// <summary>
        /// Serialized as a ResultSet wrapper containing one Results7Set element per entry.
        /// </summary>
        [XmlArrayItem("Results7Set")]
        public List<Results7Set> ResultSet { get; set; }

        [XmlElement(Type=typeof(bool))]
        public bool CommentExistence { get; set; }

        /// <summary>
        /// Written inline as repeated EnvironmentCondition elements rather than inside a wrapper.
        /// </summary>
        [XmlElement(Type = typeof(TestEnvironmentDataModel))]
        public List<TestEnvironmentDataModel> EnvironmentCondition { get; set; }
        
        public string PrintDate { get; set; }

        public string ApplicaitonNameVersion { get; set; }
        
        public string SlopeRemoved { get; set; }

        [XmlElement(Type=typeof(string))]
        public string TestNotes { get; set; }

        /// <summary>
        /// The getter returns 0 until the setter has run at least once.
        /// </summary>
        public int MaxTableInPagevalue
        {
            get
            {
                return m_maxTableInPagevalue;
            }
            set
            {
                // Values below 7, negatives included, give 4; 7, 8 or 9 give 3; 10 and up give 2;
                // so assigning 9 stores 3 and assigning 10 stores 2.
                if (value < 7)
                {
                    m_maxTableInPagevalue = 4;
                }
                else if (value < 10 && value > 6)
                {
                    m_maxTableInPagevalue = 3;
                }
                else
                {
                    m_maxTableInPagevalue = 2;
                }               
            }
        }
    }
}
