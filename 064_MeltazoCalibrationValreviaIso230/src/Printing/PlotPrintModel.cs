#region

using System.Collections.Generic;
using System.Xml.Serialization;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;
using Meltazo.Calibration.Valrevia.Iso230.Part2.ViewModels;

#endregion


namespace Meltazo.Calibration.Valrevia.Iso230.Part6.Printing
{
    /// <summary>
    ///     Print model class for plot test.
    /// </summary>
    public class PlotPrintModel : BasePrintModel
    {
        /// <summary>
        ///     Initializes a new instance of the <see cref="PlotPrintModel" /> class.
        /// </summary>
        public PlotPrintModel()
        {
            // Both lists start empty rather than null, so the report can enumerate them even when
            // nothing was added. AnalysisFeaturesSingular gets no list here and stays null until
            // it is assigned.
            MaxResults = new List<FeatureViewModel>();
            // Holds one entry for each analysed diagonal, in the order the caller adds them.
            TestInformation = new List<TestInformation>();
        }

        /// <summary>
        ///     Gets or sets the test information of whole analysis.
        /// </summary>
        /// <value> The test information. </value>
        public List<TestInformation> TestInformation { get; set; }

        /// <summary>
        ///     Gets or sets the image path.
        /// </summary>
        /// <value> The image path. </value>
        public string ImagePath { get; set; }

        /// <summary>
        ///     Gets or sets the unit system of analysis.
        /// </summary>
        /// <value> The unit system. </value>
        public string AnalysisUnit { set; get; }

        /// <summary>
        ///     Gets or sets the name of analysis.
        /// </summary>
        /// <value> The name. </value>
        public string AnalysisName { set; get; }

        /// <summary>
        ///     Gets or sets the plane face.
        /// </summary>
        /// <value> The plane face. </value>
        public string PlaneFace { set; get; }

        /// <summary>
        ///     Gets or sets the maximum resuslts.
        /// </summary>
        /// <value> The maximum resuslts. </value>
        [XmlElement(Type = typeof (FeatureViewModel))]
        public List<FeatureViewModel> MaxResults { set; get; }

        /// <summary>
        ///     Gets or sets the analysis parameters.
        /// </summary>
        /// <value> The analysis parameters. </value>
        [XmlElement(Type = typeof (FeatureViewModel))]
        public List<FeatureViewModel> AnalysisFeaturesSingular { get; set; }

        #region COMMENT VARIABLES

        /// <summary>
        ///     Gets or sets a value indicating whether [comment existence].
        /// </summary>
        /// <value> <c>true</c> if [comment existence]; otherwise, <c>false</c> . </value>
        [XmlElement(Type = typeof (bool))]
        public bool CommentExistence { set; get; }

        /// <summary>
        ///     Gets or sets the test notes.
        /// </summary>
        /// <value> The test notes. </value>
        [XmlElement(Type = typeof (string))]
        public string TestNotes { set; get; }

        #endregion

        /// <summary>
        ///     Gets or sets the print date.
        /// </summary>
        /// <value> The print date. </value>
        public string PrintDate { get; set; }

        /// <summary>
        ///     Gets or sets the name of the application and version.
        /// </summary>
        /// <value> The name of the application and version. </value>
        public string ApplicationNameVersion { get; set; }


        /// <summary>
        /// A free-text note that goes with the printed results. It has no XML attribute, so it is
        /// serialized under its property name.
        /// </summary>
        public string UncertaintyNotes { get; set; }
    }
}
