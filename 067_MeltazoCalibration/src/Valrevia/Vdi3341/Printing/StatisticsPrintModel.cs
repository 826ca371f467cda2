using System.Collections.Generic;
using System.Xml.Serialization;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;

namespace Meltazo.Calibration.Valrevia.Vdi3341.Printing
{
   /// <summary>
   /// Model class for print template
   /// </summary>
   public class StatisticsPrintModel : BasePrintModel
   {
      /// <summary>
      /// Initialises a new instance of the <see cref="StatisticsPrintModel"/> class.
      /// </summary>
      public StatisticsPrintModel()
      {
         // Every list is created here so an empty report serializes as empty sections instead of
         // failing on null.
         AnalysisFeatures = new List<FormattedReading>();
         EnvironmentCondition = new List<TestEnvironmentDataModel>();
         ForwardDeviations = new List<StatsData>();
         ReverseDeviations = new List<StatsData>();
         Summaries = new List<Summary>();
         TestEquipment = new List<TestEquipmentPrintItem>();
      }

      /// <summary>
      /// Gets or sets the analysis unit.
      /// </summary>
      public string AnalysisUnit
      {
         get;
         set;
      }

      /// <summary>
      /// Gets or sets the analysis unit name.
      /// </summary>
      public string AnalysisUnitName
      {
         get;
         set;
      }

      /// <summary>
      /// Gets or sets the target unitt.
      /// </summary>
      public string TargetUnit
      {
         get;
         set;
      }

      /// <summary>
      /// Gets or sets the analysis name.
      /// </summary>
      public string AnalysisName
      {
         get;
         set;
      }

      /// <summary>
      /// Gets or sets the list of test equipment.
      /// </summary>
      [XmlArray("TestEquipment"), XmlArrayItem("TestEquipmentPrintItem")]
      public List<TestEquipmentPrintItem> TestEquipment
      {
         get;
         set;
      }

      /// <summary>
      /// Gets or sets the is bidirectional.
      /// </summary>
      /// <value>
      /// The is bidirectional.
      /// </value>
      public bool IsBidirectional
      {
         // Lets the template decide whether the reverse columns apply.
         get;
         set;
      }

      /// <summary>
      /// Gets or sets the scatter factor.
      /// </summary>
      /// <value>
      /// The scatter factor.
      /// </value>
      public string ScatterFactor
      {
         // Held as text so the report prints the factor exactly as it was formatted for display.
         get;
         set;
      }

      /// <summary>
      /// Gets or sets the environment condition.
      /// </summary>
      [XmlElement(Type = typeof(TestEnvironmentDataModel))]
      public List<TestEnvironmentDataModel> EnvironmentCondition
      {
         get;
         set;
      }

      [XmlElement(Type = typeof(FormattedReading))]
      public List<FormattedReading> AnalysisFeatures
      {
         get;
         set;
      }

      /// <summary>
      /// Gets or sets the print date.
      /// </summary>
      public string PrintDate
      {
         get;
         set;
      }

      /// <summary>
      /// Gets or sets the slope removed.
      /// </summary>
      public string SlopeRemoved
      {
         get;
         set;
      }

      /// <summary>
      /// Forward and reverse rows serialize as repeated StatsData elements side by side; the
      /// template separates them only by the property name.
      /// </summary>
      [XmlElement(Type = typeof(StatsData))]
      public List<StatsData> ForwardDeviations
      {
         get;
         set;
      }

      [XmlElement(Type = typeof(StatsData))]
      public List<StatsData> ReverseDeviations
      {
         get;
         set;
      }

      /// <summary>
      /// One summary row per target, pairing forward and backward figures around the positional
      /// deviation.
      /// </summary>
      [XmlElement(Type = typeof(Summary))]
      public List<Summary> Summaries
      {
         get;
         set;
      }

      /// <summary>
      /// Gets or sets the comment existence.
      /// </summary>
      /// <value>
      /// The comment existence.
      /// </value>
      [XmlElement(Type = typeof(bool))]
      public bool CommentExistence
      {
         get;
         set;
      }

      /// <summary>
      /// Gets or sets the comments.
      /// </summary>
      /// <value>
      /// The test notes.
      /// </value>
      [XmlElement(Type = typeof(string))]
      public string TestNotes
      {
         get;
         set;
      }
   }
}
