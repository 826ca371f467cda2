using System.Collections.Generic;
using System.Xml.Serialization;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;
using Meltazo.Calibration.Valrevia.Iso230.Part2.ViewModels;

namespace Meltazo.Calibration.Valrevia.Iso230.Part2.Printing
{
    /// <summary>
    /// Plot print model object
    /// </summary>
    public class PlotPrintModel : IsoBasePrintModel
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="PlotPrintModel"/> class.
        /// </summary>
        public PlotPrintModel()
        {
            // Only these two lists are created here; AnalysisFeaturesSingular and
            // EnvironmentCondition stay null until they are assigned.
            AnalysisFeatures = new List<FeatureViewModel>();
            TestEquipment = new List<TestEquipmentPrintItem>();
        }

        /// <summary>
        /// Gets or sets the analysis features.
        /// </summary>
        /// <value>
        /// The analysis features.
        /// </value>
        [XmlElement(Type = typeof(FeatureViewModel))]
        public List<FeatureViewModel> AnalysisFeatures { get; set; }

        /// <summary>
        /// Gets or sets the analysis features singular.
        /// </summary>
        /// <value>
        /// The analysis features singular.
        /// </value>
        [XmlElement(Type = typeof(FormattedReading))]
        public List<FormattedReading> AnalysisFeaturesSingular { get; set; }

        /// <summary>
        /// Gets or sets the name of the analysis.
        /// </summary>
        /// <value>
        /// The name of the analysis.
        /// </value>
        public string AnalysisName { get; set; }

        /// <summary>
        /// Gets or sets the analysis unit.
        /// </summary>
        /// <value>
        /// The analysis unit.
        /// </value>
        public string AnalysisUnit { get; set; }

        /// <summary>
        /// Gets or sets the application name version.
        /// </summary>
        /// <value>
        /// The application name version.
        /// </value>
        public string ApplicationNameVersion { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [comment existence].
        /// </summary>
        /// <value>
        /// <c>true</c> if [comment existence]; otherwise, <c>false</c>.
        /// </value>
        [XmlElement(Type = typeof(bool))]
        public bool CommentExistence { get; set; }

        /// <summary>
        /// Gets or sets the environment condition.
        /// </summary>
        /// <value>
        /// The environment condition.
        /// </value>
        [XmlElement(Type = typeof(TestEnvironmentDataModel))]
        public List<TestEnvironmentDataModel> EnvironmentCondition { get; set; }

        /// <summary>
        /// Gets or sets the image path object.
        /// </summary>
        /// <value>
        /// The image path.
        /// </value>
        public string ImagePath { get; set; }

        /// <summary>
        /// Gets or sets the print date.
        /// </summary>
        /// <value>
        /// The print date.
        /// </value>
        public string PrintDate { get; set; }

        /// <summary>
        /// Gets or sets the slope removed.
        /// </summary>
        /// <value>
        /// The slope removed.
        /// </value>
        public string SlopeRemoved { get; set; }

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
        /// Gets or sets the test notes.
        /// </summary>
        /// <value>
        /// The test notes.
        /// </value>
        [XmlElement(Type = typeof(string))]
        public string TestNotes { get; set; }
    }
}
