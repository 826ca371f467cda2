/*
 * Holds the values that a graph report and a statistics report are printed from, shaped for
 * System.Xml.Serialization by the attributes on their members. GraphPrintModel and
 * StatisticsPrintModel each collect strings and lists for one report. StatisticsPrintModel nests
 * Summary rows, and both those rows and its RunCounter list hold RunValuesCollection items, each
 * of which holds Iso10360Error values. Constructors create most lists empty so callers can add
 * items without null checks, and the attributes fix the element names the serializer writes.
 */
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Meltazo.Calibration.Analysis.Iso10360.Printing
{
    /// <summary>
    /// Carries one error as a string, so the serialized element holds the text exactly as the
    /// caller formatted it.
    /// </summary>
    public class Iso10360Error
    {
        public string ErrorValue { get; set; }
    }

    public class GraphPrintModel
    {
        public string StyleSheetPath { get; set; }
        public string MachineName { get; set; }
        public string SerialNumber { get; set; }
        public string AxisName { get; set; }
        public string AnalysisUnit { get; set; }
        public string AnalysisName { get; set; }
        public string CharacteristicName { get; set; }

        /// <summary>
        /// XmlArray with XmlArrayItem writes one TestEquipment wrapper element holding one
        /// TestEquipmentPrintItem element per list entry.
        /// </summary>
        [XmlArray("TestEquipment")]
        [XmlArrayItem("TestEquipmentPrintItem")]
        public List<TestEquipmentPrintItem> TestEquipment { get; set; }

        public string Targets { get; set; }
        public string RunInfo { get; set; }
        public string TestDate { get; set; }
        public string CompanyLogo { get; set; }
        public string LogoPath { get; set; }
        public string Title { get; set; }

        /// <summary>
        /// XmlElement on a list drops the wrapper, so each entry becomes its own
        /// EnvironmentCondition element directly under the model.
        /// </summary>
        [XmlElement(typeof(TestEnvironmentDataModel))]
        public List<TestEnvironmentDataModel> EnvironmentCondition { get; set; }

        [XmlElement(typeof(FormattedReading))]
        public List<FormattedReading> AnalysisFeaturesSet1 { get; set; }

        /// <summary>
        /// The constructor does not create this list, so it stays null until a caller assigns it,
        /// and the serializer then writes no AnalysisFeaturesSet2 elements.
        /// </summary>
        [XmlElement(typeof(FormattedReading))]
        public List<FormattedReading> AnalysisFeaturesSet2 { get; set; }

        public string PrintDate { get; set; }

        /// <summary>
        /// This is a public field rather than a property, which XmlSerializer still writes as an
        /// element.
        /// </summary>
        [XmlElement(typeof(bool))]
        public bool CommentExistence;

        public string ApplicaitonNameVersion { get; set; }

        public string SlopeRemoved { get; set; }

        [XmlElement(typeof(string))]
        public string TestNotes { get; set; }

        /// <summary>
        /// Creates three of the lists so callers can add to them at once.
        /// </summary>
        public GraphPrintModel()
        {
            AnalysisFeaturesSet1 = new List<FormattedReading>();
            EnvironmentCondition = new List<TestEnvironmentDataModel>();
            TestEquipment = new List<TestEquipmentPrintItem>();
        }
    }

    /// <summary>
    /// Statistics print model.
    /// </summary>
    public class StatisticsPrintModel
    {
        /// <summary>
        /// The summary.
        /// </summary>
        public class Summary
        {
            public Summary()
            {
                Measurements = new List<RunValuesCollection>();
            }
            public string Index { get; set; }
            public string Length { get; set; }

            /// <summary>
            /// XmlArrayItem alone keeps a Measurements wrapper element and names each entry inside
            /// it RunValuesCollection.
            /// </summary>
            [XmlArrayItem("RunValuesCollection")]
            public List<RunValuesCollection> Measurements  { get; set; }
           
            public string RepeatabilityRange { get; set; }
        }

        public StatisticsPrintModel()
        {
            TestEquipment = new List<TestEquipmentPrintItem>();
            Summaries = new List<Summary>();
            EnvironmentCondition = new List<TestEnvironmentDataModel>();
            RunCounter = new List<RunValuesCollection>();
        }
        /// <summary>
        /// The constructor does not create AnalysisFeatures, so it is null until assigned.
        /// </summary>
        [XmlElement(typeof(FormattedReading))]
        public List<FormattedReading> AnalysisFeatures { get; set; }
        public string AnalysisName { get; set; }
        public string AnalysisUnit { get; set; }
        public string AnalysisUnitName { get; set; }
        public string ApplicaitonNameVersion { get; set; }
        public string AxisName { get; set; }
        public string CharacteristicName { get; set; }
        [XmlElement(typeof(bool))]
        public bool CommentExistence { get; set; }
        public string CompanyLogo { get; set; }
        [XmlElement(typeof(TestEnvironmentDataModel))]
        public List<TestEnvironmentDataModel> EnvironmentCondition { get; set; }
        public string LogoPath { get; set; }
        public string MachineName { get; set; }
        /// <summary>
        /// Set separately from RunCounter, so nothing in this class keeps it equal to that list's
        /// count.
        /// </summary>
        public int NumberOfRuns { get; set; }
        public string PrintDate { get; set; }

        [XmlArrayItem("RunValuesCollection")]
        public List<RunValuesCollection> RunCounter { get; set; }
        public string RunInfo { get; set; }
        public string SerialNumber { get; set; }
        public string SlopeRemoved { get; set; }
        public string StyleSheetPath { get; set; }

        /// <summary>
        /// Each Summary is written as a separate Summaries element with no wrapper around the
        /// group.
        /// </summary>
        [XmlElement(typeof(Summary))]
        public List<Summary> Summaries { get; set; }
        public string TargetInfo { get; set; }
        public string Targets { get; set; }
        public string TargetUnit { get; set; }
        public string ErrorUnit { get; set; }
        public string TestDate { get; set; }

        [XmlArray("TestEquipment")]
        [XmlArrayItem("TestEquipmentPrintItem")]
        public List<TestEquipmentPrintItem> TestEquipment { get; set; }

        [XmlElement(typeof(string))]
        public string TestNotes { get; set; }
        public string Title { get; set; }
        public string UncertaintyNotes { get; set; }
    }

    public class RunValuesCollection
    {
        public RunValuesCollection()
        {
            Values = new List<Iso10360Error>();
        }
        public int Index { get; set; }

        /// <summary>
        /// Each error is written as an Iso10360Error element inside a Values wrapper.
        /// </summary>
        [XmlArrayItem("Iso10360Error")]
        public List<Iso10360Error> Values { get; set; }
    }
}
