#region

using System.Collections.Generic;
using System.Xml.Serialization;

#endregion

namespace Meltazo.Calibration.Valrevia.Iso230.Part2.Printing
{
    /// <summary>
    /// Print class that represents the list of results
    /// </summary>
    public class Results7Set
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="Results7Set"/> class.
        /// </summary>
        public Results7Set()
        {
            // Every list starts empty and never null, so a print template can enumerate them
            // without null checks.
            Targets = new List<FormattedTarget>();
            Measurements = new List<RunValuesCollection>();
            MeanDeviations = new List<RunValuesCollection>();
            StdDeviations = new List<RunValuesCollection>();
            // The standard-deviation lists and the mean plus or minus twice the standard deviation
            // hold RunValuesCollection items, each carrying positive and negative values side by
            // side.
            StdDeviations_X2 = new List<RunValuesCollection>();
            StdDeviations_X4 = new List<RunValuesCollection>();
            MeanPlusStdX2 = new List<RunValuesCollection>();
            MeanMinusStdX2 = new List<RunValuesCollection>();
            // These four lists hold one formatted string per entry, each for both directions
            // combined, not a positive and negative pair.
            Reversal = new List<string>();
            IntermediateValue = new List<string>();
            MeanDeviationBoth = new List<string>();
            RepeatabilityBoth = new List<string>();
        }

        /// <summary>
        /// Gets or sets the targets.
        /// </summary>
        /// <value>
        /// The targets.
        /// </value>
        [XmlArrayItem("Targets")]
        public List<FormattedTarget> Targets { get; set; }

        /// <summary>
        /// Gets or sets the measurements.
        /// </summary>
        /// <value>
        /// The measurements.
        /// </value>
        [XmlArrayItem("RunValuesCollection")]
        public List<RunValuesCollection> Measurements { get; set; }

        /// <summary>
        /// Gets or sets the mean deviations.
        /// </summary>
        /// <value>
        /// The mean deviations.
        /// </value>
        [XmlArrayItem("RunValuesCollection")]
        public List<RunValuesCollection> MeanDeviations { get; set; }

        /// <summary>
        /// Gets or sets the std deviations.
        /// </summary>
        /// <value>
        /// The std deviations.
        /// </value>
        [XmlArrayItem("RunValuesCollection")]
        public List<RunValuesCollection> StdDeviations { get; set; }

        /// <summary>
        /// Gets or sets the std deviations_ x2.
        /// </summary>
        /// <value>
        /// The std deviations_ x2.
        /// </value>
        [XmlArrayItem("RunValuesCollection")]
        public List<RunValuesCollection> StdDeviations_X2 { get; set; }

        /// <summary>
        /// Gets or sets the std deviations_ x4.
        /// </summary>
        /// <value>
        /// The std deviations_ x4.
        /// </value>
        [XmlArrayItem("RunValuesCollection")]
        public List<RunValuesCollection> StdDeviations_X4 { get; set; }

        /// <summary>
        /// Gets or sets the mean plus std x2.
        /// </summary>
        /// <value>
        /// The mean plus std x2.
        /// </value>
        [XmlArrayItem("RunValuesCollection")]
        public List<RunValuesCollection> MeanPlusStdX2 { get; set; }

        /// <summary>
        /// Gets or sets the mean minus std x2.
        /// </summary>
        /// <value>
        /// The mean minus std x2.
        /// </value>
        [XmlArrayItem("RunValuesCollection")]
        public List<RunValuesCollection> MeanMinusStdX2 { get; set; }

        /// <summary>
        /// Gets or sets the reversal.
        /// </summary>
        /// <value>
        /// The reversal.
        /// </value>
        public List<string> Reversal { get; set; }

        /// <summary>
        /// Gets or sets the intermediate value.
        /// </summary>
        /// <value>
        /// The intermediate value.
        /// </value>
        public List<string> IntermediateValue { get; set; }

        /// <summary>
        /// Gets or sets the mean deviation both.
        /// </summary>
        /// <value>
        /// The mean deviation both.
        /// </value>
        public List<string> MeanDeviationBoth { get; set; }

        /// <summary>
        /// Gets or sets the repeatability both.
        /// </summary>
        /// <value>
        /// The repeatability both.
        /// </value>
        public List<string> RepeatabilityBoth { get; set; }
    }
}
