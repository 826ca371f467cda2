using System;
using System.Collections.Generic;
using System.Xml.Serialization;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Print;

namespace ErrorCompensation.Printing
{
  /// <summary>
  /// Report model for one axis error compensation printout. Every header value is held as display
  /// text, so formatting and units are applied before the model is filled.
  /// </summary>
  public class ErrorCompPrintModel : BasePrintModel
  {
    /// <summary>
    /// Starts with an empty table so binding and serialization never meet a null list.
    /// TestEquipment is not set here and stays null until assigned.
    /// </summary>
    public ErrorCompPrintModel()
    {
      ErrorCompensation = new List<StatsData>();
    }

    #region - Bind and Parse Logic -

    /// <summary>
    ///   Gets or sets a value indicating whether this report is Combined
    /// </summary>
    /// <value><c>true</c> if this instance is combined; otherwise, <c>false</c> .</value>
    public bool IsCombined { get; set; }

    /// <summary>
    ///   Gets or sets a value indicating Table Type
    /// </summary>
    /// <value>the table type</value>
    public string Tabletype { get; set; }


    /// <summary>
    ///   Gets or sets a value indicating Compensation Type
    /// </summary>
    /// <value>the compensation type</value>
    public string Compensationtype { get; set; }

    /// <summary>
    ///   Gets or sets a value indicating Compensation Resolution
    /// </summary>
    /// <value>the compensation resolution</value>
    public string Compensationresolution { get; set; }

    /// <summary>
    ///   Gets or sets a value indicating Sign Convention
    /// </summary>
    /// <value>The sign convention</value>
    public string Signconvention { get; set; }

    /// <summary>
    ///   Gets or sets a value indicating Reference Position
    /// </summary>
    /// <value>
    ///   Reference Position
    /// </value>
    public string Referenceposition { get; set; }

    /// <summary>
    ///   Gets or sets a value indicating Compensation start
    /// </summary>
    /// <value>The compensation start.</value>
    public string Compensationstart { get; set; }

    /// <summary>
    ///   Gets or sets a value indicating Compensation end
    /// </summary>
    /// <value>The compensation end.</value>
    public string Compensationend { get; set; }

    /// <summary>
    ///   Gets or sets a value indicating Compensation Spacing
    /// </summary>
    /// <value>The Compensation Spacing.</value>
    public string Compensationspacing { get; set; }

    /// <summary>
    ///   Gets or sets a value indicating Number of Compensation Point
    /// </summary>
    /// <value>Number Of Compensation Point</value>
    public string NumberofCompensationPoint { get; set; }

    /// <summary>
    ///   Gets or sets a value indicating Error detail in Backlash
    /// </summary>
    /// <value>Backlash value</value>
    public string BacklashError { get; set; }

    /// <summary>
    /// Display text of the unit used for the error columns.
    /// </summary>
    public string ErrorUnit { get; set; }
    /// <summary>
    /// Display text of the unit used for the target and position columns.
    /// </summary>
    public string TargetUnit { get; set; }

    /// <summary>
    ///   Gets or sets a value indicating Analysis unit type
    /// </summary>
    public string AnalysisUnit { get; set; }


    /// <summary>
    /// Display name that goes with AnalysisUnit.
    /// </summary>
    public string AnalysisUnitName { get; set; }

    /// <summary>
    ///   Gets or sets a value indicating Analysis type
    /// </summary>
    /// <value>Analysis type</value>
    public string AnalysisName { get; set; }

    /// <summary>
    /// Gets or sets test equipment Id, serial number and model.
    /// </summary>
    [XmlArray("TestEquipment")]
    [XmlArrayItem("TestEquipmentPrintItem")]
    public List<TestEquipmentPrintItem> TestEquipment { get; set; }

    /// <summary>
    ///   Gets or sets a value indicating whether the test is bidirectional
    /// </summary>
    /// <value><c>true</c> if the test is bidirectional; otherwise, <c>false</c> .</value>
    public bool IsBidirectional { get; set; }

    /// <summary>
    ///   Gets or sets a value indicating Number of Target
    /// </summary>
    /// <value> Number of Target</value>
    public int NumTargets { get; set; }

    /// <summary>
    ///  Gets or sets a value indicating Error Compensation Positions, Forward and Backward directions
    /// </summary>
    /// <value>Error Compensation Position List</value>
    [XmlElement(Type = typeof (StatsData))]
    public List<StatsData> ErrorCompensation { get; set; }

    /// <summary>
    /// Gets or sets Comment exists or not
    /// </summary>
    [XmlElement(Type = typeof(bool))]
    public bool CommentExistence { get; set; }

    /// <summary>
    /// Gets or sets comments on test
    /// </summary>
    [XmlElement(Type = typeof(string))]
    public string TestNotes { get; set; }

    #endregion - Bind Logic -
  }

  /// <summary>
  /// One table row as display text. FwDirection and BwDirection hold the two direction values for a
  /// position. In a combined table only one of them may carry data.
  /// </summary>
  public class StatsData
  {
    public string Index { get; set; }
    public string Positions { get; set; }
    public string FwDirection { get; set; }
    public string BwDirection { get; set; }
  }
}
