namespace Meltazo.Calibration.Valrevia.Meltazo.ViewModels
{
    using System.Collections.Generic;
    using System.Xml.Serialization;
    using Infrastructure.Entities;
    using Infrastructure.Library.Print;

    /// <summary>
    /// Model for meltazo statistics print
    /// </summary>
    public class MeltazoStatisticsPrintModel : BasePrintModel
    {
        /// <summary>
        /// Initializes a new instance of the MeltazoStatisticsPrintModel class.
        /// </summary>
        public MeltazoStatisticsPrintModel()
        {
            // Every list starts empty rather than null, so XML serialization and report templates
            // can iterate them even when a section has no data.
            AnalysisFeatures = new List<FormattedReading>();
            EnvironmentCondition = new List<TestEnvironmentDataModel>();
            ForwardDeviations = new List<DirStatisticData>();
            ReverseDeviations = new List<DirStatisticData>();
            BidirSummaries = new List<BidirStatisticData>();
            TestEquipment = new List<TestEquipmentPrintItem>();
        }

        /// <summary>
        /// Gets or sets the units of the error.
        /// </summary>
        public string AnalysisUnit
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the name of the analysis unit.
        /// </summary>
        public string AnalysisUnitName
        {
            // Holds the unit name, while AnalysisUnit is documented as the units of the error, so
            // a report can show both forms.
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the Test Target unit symbol
        /// </summary>
        public string TargetUnit
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the Title for the Analysis type
        /// </summary>
        public string AnalysisName
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the test equpipment list.
        /// </summary>
        [XmlArray("TestEquipment")]
        [XmlArrayItem("TestEquipmentPrintItem")]
        public List<TestEquipmentPrintItem> TestEquipment
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether the calibration done was a bidirectional one.
        /// </summary>
        public bool IsBidirectional
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets a value indicating how many targets where in the calibration
        /// </summary>
        public int NumTargets
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the Environment Information
        /// </summary>
        [XmlElement(Type = typeof(TestEnvironmentDataModel))]
        public List<TestEnvironmentDataModel> EnvironmentCondition
        {
            get;
            set;
        }

        /// <summary>
        /// Get or Sets the analysis features.
        /// </summary>
        [XmlElement(Type = typeof(FormattedReading))]
        public List<FormattedReading> AnalysisFeatures
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the Print Date
        /// </summary>
        public string PrintDate
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the Lona Name Version
        /// </summary>
        public string ApplicaitonNameVersion
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the Slope of the Data (usually only for straightness calibrations)
        /// </summary>
        public string SlopeRemoved
        {
            // Stays null when no slope was removed; the view model only builds a slope string for
            // straightness channels.
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the forward deviations (only uni-dir cals)
        /// </summary>
        [XmlElement(Type = typeof(DirStatisticData))]
        public List<DirStatisticData> ForwardDeviations
        {
            // ForwardDeviations, ReverseDeviations and BidirSummaries mirror the three tables
            // built by the statistics view model.
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the reverse deviations (bi-dir cals)
        /// </summary>
        [XmlElement(Type = typeof(DirStatisticData))]
        public List<DirStatisticData> ReverseDeviations
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the Summary Items (bi-dir cals)
        /// </summary>
        [XmlElement(Type = typeof(BidirStatisticData))]
        public List<BidirStatisticData> BidirSummaries
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets a value indicating whether comments exist for the test.
        /// </summary>
        [XmlElement(Type = typeof(bool))]
        public bool CommentExistence
        {
            get;
            set;
        }

        /// <summary>
        /// Gets or sets the text value of the test notes.
        /// </summary>
        [XmlElement(Type = typeof(string))]
        public string TestNotes
        {
            get;
            set;
        }
    }
}
