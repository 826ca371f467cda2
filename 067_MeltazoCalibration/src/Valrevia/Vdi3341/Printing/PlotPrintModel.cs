using System.Collections.Generic;
using System.Xml.Serialization;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;

namespace Meltazo.Calibration.Valrevia.Vdi3341.Printing
{
   /// <summary>
   /// Model class for the print template
   /// </summary>
   public class PlotPrintModel : BasePrintModel
   {
      /// <summary>
      /// Initialises a new instance of the <see cref="PlotPrintModel"/> class.
      /// </summary>
      public PlotPrintModel()
      {
         // All lists start empty so the serializer and template never meet a null collection when
         // a report has no features, environment data or equipment.
         AnalysisFeaturesSet1 = new List<FormattedReading>();
         AnalysisFeaturesSet2 = new List<FormattedReading>();
         EnvironmentCondition = new List<TestEnvironmentDataModel>();
         TestEquipment = new List<TestEquipmentPrintItem>();
      }

      /// <summary>
      /// Both feature lists are flattened into repeated elements rather than wrapped arrays, so the
      /// print template reads each reading as a direct child of the model.
      /// </summary>
      [XmlElement(Type = typeof(FormattedReading))]
      public List<FormattedReading> AnalysisFeaturesSet1
      {
         get;
         set;
      }

      [XmlElement(Type = typeof(FormattedReading))]
      public List<FormattedReading> AnalysisFeaturesSet2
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
      /// Gets or sets the analysis unit.
      /// </summary>
      public string AnalysisUnit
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
      public bool CommentExistence
      {
         // Tells the template whether to render the notes section, independent of whether
         // TestNotes holds text.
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
         // Carried as preformatted text, so the template prints it as given without any
         // conversion.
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
