/*
 * Gathers what one material sensors report prints: analysis and target labels, test equipment,
 * environment conditions, result sets and two nested statistics models, all shaped for
 * XmlSerializer. The constructor makes the three lists empty so callers can add to them directly,
 * while both statistics models stay null until assigned. MaxTableInPagevalue turns the count it is
 * given into a tables-per-page figure rather than storing that count.
 */
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Meltazo.Calibration.Valrevia.TestExplorer.Printing
{
    public class MaterialSensorsPrintModel : BasePrintModel
    {
        /// <summary>
        /// Backing store for MaxTableInPagevalue; it stays 0 until the setter runs.
        /// </summary>
        private int m_maxTableInPagevalue;
        
        public MaterialSensorsPrintModel()
        {
            TestEquipment = new List<TestEquipmentPrintItem>();

            ResultSet = new List<Results7Set>();
            EnvironmentCondition = new List<TestEnvironmentDataModel>();
        }

        [XmlElement(Type = typeof(MaterialTemperatureStatsPrintModel))]
        public MaterialTemperatureStatsPrintModel MaterialTemperatureStatsData
        {
            get;
            set;


        }

        [XmlElement(Type=typeof(EnvironmentSensorStatsPrintModel))]
        public EnvironmentSensorStatsPrintModel EnvironmentSensorStatsData
        {
            get;
            set;


        }

        public string AnalysisName { get; set; }

        public string AnalysisUnit { get; set; }

        public string AnalysisUnitName { get; set; }

        public string ApplicaitonNameVersion { get; set; }

        /// <summary>
        /// Serialized as its own element, so the flag appears in the XML even when false.
        /// </summary>
        [XmlElement(Type=typeof(bool))]
        public bool CommentExistence { get; set; }

        /// <summary>
        /// Entries are written inline as repeated EnvironmentCondition elements, not inside a
        /// wrapper.
        /// </summary>
        [XmlElement(Type = typeof(TestEnvironmentDataModel))]
        public List<TestEnvironmentDataModel> EnvironmentCondition { get; set; }

        public string ImagePath { get; set; }

        /// <summary>
        /// Reading it back returns the mapped figure, not the number assigned.
        /// </summary>
        public int MaxTableInPagevalue {
            get
            {
                return m_maxTableInPagevalue;
            }
            set
            {
                // Below 7 maps to 4, 7 to 9 maps to 3, and 10 or more maps to 2; for example,
                // setting 8 stores 3 and setting 12 stores 2; negative input also gives 4.
                if (value<7)
                {
                    m_maxTableInPagevalue = 4;
                }
               else if (value < 10 && value >6)
                {
                    m_maxTableInPagevalue = 3;
                }
               else
                {
                    m_maxTableInPagevalue = 2;
                }

               
            }
        }

        public int NumberOfRuns { get; set; }

        public string PrintDate { get; set; }

        /// <summary>
        /// Written as a ResultSet wrapper holding one Results7Set element per entry.
        /// </summary>
        [XmlArrayItem("Results7Set")]
        public List<Results7Set> ResultSet { get; set; }

        public string SlopeRemoved { get; set; }

        public string TargetInfo { get; set; }

        public string TargetUnit { get; set; }

        [XmlArray("TestEquipment")]
        [XmlArrayItem("TestEquipmentPrintItem")]
        public List<TestEquipmentPrintItem> TestEquipment { get; set; }

        [XmlElement(Type =typeof(string))]
        public string TestNotes { get; set; }
    }
}
