/*
 * Holds the data for a statistics print report as plain properties, with attributes that set how
 * XmlSerializer lays each one out. StatisticsPrintModel carries the report preamble, test
 * equipment, environment conditions, notes and a list of Results7Set objects. Each Results7Set
 * groups lists of formatted targets, run value collections and string columns. Neither class
 * computes anything: callers fill the properties, and the constructors start every list empty so
 * items can be added straight away.
 */
namespace Meltazo.Calibration.Valrevia.Iso230.Part2.V1988.Printing
{
    using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
    using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;
    using Meltazo.Calibration.Valrevia.Iso230.Part2.Printing;
    using Meltazo.Calibration.Valrevia.Iso230.Part2.ViewModels;
    using System.Collections.Generic;
    using System.Xml.Serialization;

    public class StatisticsPrintModel : BasePrintModel
    {
        /// <summary>
        /// Starting each list empty rather than null lets callers add items without a null check.
        /// </summary>
        public StatisticsPrintModel()
        {
            this.TestEquipment = new List<TestEquipmentPrintItem>();
            this.ResultSet = new List<Results7Set>();
            this.AnalysisFeatures = new List<FeatureViewModel>();
            this.EnvironmentCondition = new List<TestEnvironmentDataModel>();

            this.AnalysisFeaturesSingular = new List<FormattedReading>();
        }

        // preamble
        public string AnalysisUnit { get; set; }
        public string AnalysisUnitName { get; set; }
        public string AnalysisName { get; set; }

        /// <summary>
        /// Serialized as one TestEquipment wrapper element holding one TestEquipmentPrintItem
        /// element per list item.
        /// </summary>
        [XmlArray("TestEquipment"),
            XmlArrayItem("TestEquipmentPrintItem")]
        public List<TestEquipmentPrintItem> TestEquipment { get; set; }

        public string TargetInfo { get; set; }
        public int NumberOfRuns { get; set; }
        public string StandardDeviationFactor { get; set; }
        public int Sections { get; set; }
        public string TargetUnit { get; set; }

        // measurements
        [XmlArrayItem("Results7Set")]
        public List<Results7Set> ResultSet { get; set; }

        /// <summary>
        /// With XmlElement on a list, items are written directly inside the parent with no wrapper,
        /// each as an element named after the property, so renaming the property changes the XML
        /// element names.
        /// </summary>
        [XmlElement(Type = typeof(FeatureViewModel))]
        public List<FeatureViewModel> AnalysisFeatures { get; set; }

        [XmlElement(Type = typeof(TestEnvironmentDataModel))]
        public List<TestEnvironmentDataModel> EnvironmentCondition { get; set; }

        [XmlElement(Type = typeof(FormattedReading))]
        public List<FormattedReading> AnalysisFeaturesSingular { get; set; }

        [XmlElement(Type = typeof(bool))]
        public bool CommentExistence { get; set; }

        [XmlElement(Type = typeof(string))]
        public string TestNotes { get; set; }
        
        public string PrintDate { get; set; }

        public string ApplicationNameVersion { get; set; }

        public string SlopeRemoved { get; set; }

        public string UncertaintyNotes { get; set; }
        
        [XmlElement(Type = typeof(string))]
        public string RepeatabilityName { get; set; }
    }

    public class Results7Set
    {
        /// <summary>
        /// All eleven lists start empty, so a set with no data serializes as empty wrappers instead
        /// of leaving the elements out.
        /// </summary>
        public Results7Set()
        {
            this.Targets = new List<FormattedTarget>();
            this.Measurements = new List<RunValuesCollection>();
            this.MeanDeviations = new List<RunValuesCollection>();
            this.StdDeviations = new List<RunValuesCollection>();
            this.StdDeviations_X2 = new List<RunValuesCollection>();
            this.StdDeviations_X4 = new List<RunValuesCollection>();
            this.MeanPlusStdX2 = new List<RunValuesCollection>();
            this.MeanMinusStdX2 = new List<RunValuesCollection>();


            this.Reversal = new List<string>();
            this.IntermediateValue = new List<string>();
            this.RepeatabilityBoth = new List<string>();
        }

        /// <summary>
        /// The wrapper takes the property name and each item is also named Targets, giving nested
        /// elements such as &lt;Targets&gt;&lt;Targets&gt;…&lt;/Targets&gt;&lt;/Targets&gt;.
        /// </summary>
        [XmlArrayItem("Targets")]
        public List<FormattedTarget> Targets { get; set; }

        /// <summary>
        /// This and the following collection lists share the item name RunValuesCollection, so only
        /// their wrapper element, named after the property, tells them apart in the XML.
        /// </summary>
        [XmlArrayItem("RunValuesCollection")]
        public List<RunValuesCollection> Measurements { get; set; }

        [XmlArrayItem("RunValuesCollection")]
        public List<RunValuesCollection> MeanDeviations { get; set; }

        [XmlArrayItem("RunValuesCollection")]
        public List<RunValuesCollection> StdDeviations { get; set; }

        [XmlArrayItem("RunValuesCollection")]
        public List<RunValuesCollection> StdDeviations_X2 { get; set; }
        

        [XmlArrayItem("RunValuesCollection")]
        public List<RunValuesCollection> StdDeviations_X4 { get; set; }

        [XmlArrayItem("RunValuesCollection")]
        public List<RunValuesCollection> MeanPlusStdX2 { get; set; }
        [XmlArrayItem("RunValuesCollection")]
        public List<RunValuesCollection> MeanMinusStdX2 { get; set; }
        
        /// <summary>
        /// With no attributes, these string lists get a wrapper named after the property and
        /// default item elements named string.
        /// </summary>
        public List<string> Reversal { get; set; }
        
        public List<string> IntermediateValue { get; set; }
        
        public List<string> RepeatabilityBoth { get; set; }
    }
}
