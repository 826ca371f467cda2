#region

using System.Collections.Generic;
using System.Xml.Serialization;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;
using Meltazo.Calibration.Valrevia.Iso230.Part2.ViewModels;

#endregion

namespace Meltazo.Calibration.Valrevia.Iso230.Part2.Printing
{
    /// <summary>
    /// Print class for statistics analysis
    /// </summary>
    public class StatisticsPrintModel : IsoBasePrintModel
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="StatisticsPrintModel"/> class.
        /// </summary>
        public StatisticsPrintModel()
        {
            // All list members start empty, unlike PlotPrintModel, where EnvironmentCondition and
            // AnalysisFeaturesSingular start null.
            TestEquipment = new List<TestEquipmentPrintItem>();
            // ResultSet holds one Results7Set per entry, in the order it is filled.
            ResultSet = new List<Results7Set>();

            AnalysisFeatures = new List<FeatureViewModel>();
            EnvironmentCondition = new List<TestEnvironmentDataModel>();
            AnalysisFeaturesSingular = new List<FormattedReading>();
        }

        /// <summary>
        /// Gets or sets the analysis unit.
        /// </summary>
        /// <value>
        /// The analysis unit.
        /// </value>
        public string AnalysisUnit { get; set; }

        /// <summary>
        /// Gets or sets the analysis unit name.
        /// </summary>
        /// <value>
        /// The analysis unit name.
        /// </value>
        public string AnalysisUnitName { get; set; }

        /// <summary>
        /// Gets or sets the name of the analysis.
        /// </summary>
        /// <value>
        /// The name of the analysis.
        /// </value>
        public string AnalysisName { get; set; }

        /// <summary>
        /// Gets or sets the test equipment.
        /// </summary>
        /// <value>
        /// The test equipment.
        /// </value>
        [XmlArray("TestEquipment")]
        [XmlArrayItem("TestEquipmentPrintItem")]
        public List<TestEquipmentPrintItem> TestEquipment { get; set; }

        /// <summary>
        /// Gets or sets the target info.
        /// </summary>
        /// <value>
        /// The target info.
        /// </value>
        public string TargetInfo { get; set; }

        /// <summary>
        /// Gets or sets the number of runs.
        /// </summary>
        /// <value>
        /// The number of runs.
        /// </value>
        public int NumberOfRuns { get; set; }

        /// <summary>
        /// Gets or sets the standard deviation factor.
        /// </summary>
        /// <value>
        /// The standard deviation factor.
        /// </value>
        public string StandardDeviationFactor { get; set; }

        /// <summary>
        /// Gets or sets the sections.
        /// </summary>
        /// <value>
        /// The sections.
        /// </value>
        public int Sections { get; set; }

        /// <summary>
        /// Gets or sets the target unit.
        /// </summary>
        /// <value>
        /// The target unit.
        /// </value>
        public string TargetUnit { get; set; }

        /// <summary>
        /// Gets or sets the result set.
        /// </summary>
        /// <value>
        /// The result set.
        /// </value>
        [XmlArrayItem("Results7Set")]
        public List<Results7Set> ResultSet { get; set; }

        /// <summary>
        /// Gets or sets the analysis features.
        /// </summary>
        /// <value>
        /// The analysis features.
        /// </value>
        [XmlElement(Type = typeof(FeatureViewModel))]
        public List<FeatureViewModel> AnalysisFeatures { get; set; }

        /// <summary>
        /// Gets or sets the environment condition.
        /// </summary>
        /// <value>
        /// The environment condition.
        /// </value>
        [XmlElement(Type = typeof(TestEnvironmentDataModel))]
        public List<TestEnvironmentDataModel> EnvironmentCondition { get; set; }

        /// <summary>
        /// Gets or sets the analysis features singular.
        /// </summary>
        /// <value>
        /// The analysis features singular.
        /// </value>
        [XmlElement(Type = typeof(FormattedReading))]
        public List<FormattedReading> AnalysisFeaturesSingular { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [comment existence].
        /// </summary>
        /// <value>
        /// <c>true</c> if [comment existence]; otherwise, <c>false</c>.
        /// </value>
        [XmlElement(Type = typeof(bool))]
        public bool CommentExistence { get; set; }

        /// <summary>
        /// Gets or sets the test notes.
        /// </summary>
        /// <value>
        /// The test notes.
        /// </value>
        [XmlElement(Type = typeof(string))]
        public string TestNotes { get; set; }

        /// <summary>
        /// Gets or sets the print date.
        /// </summary>
        /// <value>
        /// The print date.
        /// </value>
        public string PrintDate { get; set; }

        /// <summary>
        /// Gets or sets the application name version.
        /// </summary>
        /// <value>
        /// The application name version.
        /// </value>
        public string ApplicationNameVersion { get; set; }

        /// <summary>
        /// Gets or sets the slope removed.
        /// </summary>
        /// <value>
        /// The slope removed.
        /// </value>
        public string SlopeRemoved { get; set; }
    }
}
