/*
 * Holds the data that the ASME 5.54 plot and statistics reports are serialized from. Each report
 * class extends BasePrintModel and keeps display-ready strings and lists. Its constructor creates
 * every list empty, so callers can append rows without null checks. AsmeStatsPrinting adds
 * per-target StatsData rows for each direction and Summary rows. Properties marked XmlArray
 * serialize inside one wrapper element, while XmlElement lists serialize as repeated sibling
 * elements with no wrapper.
 */
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;
using System.Collections.Generic;
using System.Xml.Serialization;

#region Asme554 Plot Print Model

namespace Meltazo.Calibration.Valrevia.Asme554.Printing
{
    public class AsmePlotPrinting: BasePrintModel
    {
        public AsmePlotPrinting()
        {
            // The lists start empty rather than null. An empty TestEquipment list still serializes
            // as an empty wrapper element, while empty XmlElement lists write nothing.
            this.AnalysisFeatures = new List<FormattedReading>();
            this.EnvironmentCondition = new List<TestEnvironmentDataModel>();
            this.TestEquipment = new List<TestEquipmentPrintItem>();          
        }

        public string AnalysisUnit { get; set; }
        public string AnalysisName { get; set; }

        /// <summary>
        /// Serializes as one TestEquipment element that holds a TestEquipmentPrintItem child for
        /// each entry.
        /// </summary>
        [XmlArray("TestEquipment"), XmlArrayItem("TestEquipmentPrintItem")]
        public List<TestEquipmentPrintItem> TestEquipment {get;set;}

        /// <summary>
        /// No ElementName is given, so each entry becomes a sibling element named
        /// EnvironmentCondition, with no enclosing element.
        /// </summary>
        [XmlElement(Type = typeof(TestEnvironmentDataModel))]
        public List<TestEnvironmentDataModel> EnvironmentCondition {get;set;}

        [XmlElement(Type = typeof(FormattedReading))]
        public List<FormattedReading> AnalysisFeatures {get;set;}

        [XmlElement(Type = typeof(bool))]
        public bool CommentExistence { get; set; }

        [XmlElement(Type = typeof(string))]
        public string TestNotes { get; set; }

        public string SlopeRemoved { get; set; }
    }
}

#endregion

#region Asme554 Stats Print Models

namespace Meltazo.Calibration.Valrevia.Asme554.Printing
{
    public class AsmeStatsPrinting : BasePrintModel
    {
        public AsmeStatsPrinting()
        {
            this.AnalysisFeatures = new List<FormattedReading>();
            this.EnvironmentCondition = new List<TestEnvironmentDataModel>();
            // Forward and reverse rows share the StatsData shape. They are kept apart only by
            // which list they are in, and serialize as ForwardDeviations and ReverseDeviations
            // siblings.
            this.ForwardDeviations = new List<StatsData>();
            this.ReverseDeviations = new List<StatsData>();
            this.Summaries = new List<Summary>();
            this.TestEquipment = new List<TestEquipmentPrintItem>();
        }

        [XmlElement(Type = typeof(bool))]
        public bool CommentExistence { get; set; }

        public string AnalysisUnit { get; set; }

        public string AnalysisUnitName { get; set; }

        public string TargetUnit { get; set; }

        public string AnalysisName { get; set; }

        [XmlArray("TestEquipment"), XmlArrayItem("TestEquipmentPrintItem")]
        public List<TestEquipmentPrintItem> TestEquipment { get; set; }

        public bool IsBidirectional { get; set; }

        [XmlElement(Type = typeof(TestEnvironmentDataModel))]
        public List<TestEnvironmentDataModel> EnvironmentCondition { get; set; }

        [XmlElement(Type = typeof(FormattedReading))]
        public List<FormattedReading> AnalysisFeatures { get; set; }

        public string SlopeRemoved { get; set; }

        [XmlElement(Type = typeof(StatsData))]
        public List<StatsData> ForwardDeviations { get; set; }

        [XmlElement(Type = typeof(StatsData))]
        public List<StatsData> ReverseDeviations { get; set; }

        [XmlElement(Type = typeof(Summary))]
        public List<Summary> Summaries { get; set; }

        [XmlElement(Type = typeof(string))]
        public string TestNotes { get; set; }
    }

    /// <summary>
    /// One table row per target, with every value stored as text, so numbers must be formatted
    /// before they are assigned. There are only five run columns, so a sixth or later run has no
    /// place in a row.
    /// </summary>
    public class StatsData
    {
        public string Index { get; set; }
        public string Target { get; set; }
        public string Run1 { get; set; }
        public string Run2 { get; set; }
        public string Run3 { get; set; }
        public string Run4 { get; set; }
        public string Run5 { get; set; }
        public string Mean { get; set; }
        public string StdDeviation { get; set; }
        public string MeanAdd3s { get; set; }
        public string MeanSub3s { get; set; }
    }

    /// <summary>
    /// A per-target summary row that pairs the forward, reverse and bidirectional repeatability
    /// with both mean deviations and the reversal value, also held as text.
    /// </summary>
    public class Summary
    {
        public string Index { get; set; }
        public string Target { get; set; }
        public string FwRep { get; set; }
        public string BwRep { get; set; }
        public string BidirRep { get; set; }
        public string FwMean { get; set; }
        public string BwMean { get; set; }
        public string Reversal { get; set; }
    }
}

#endregion
