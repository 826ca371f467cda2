namespace Meltazo.Calibration.Valrevia.Api
{
  /// <summary>
  /// class inheriting all parameters that are specified when computing 
  /// error compensation.
  /// </summary>
  public class CompensationSpecifications
  {
    /// <summary>
    /// gets or sets the position of the end limit switch.
    /// </summary>
      public double EndPosition { get; set; }

    /// <summary>
    /// gets or sets the target resolution of the error compensation.
    /// </summary>
      public double ErrorResolution { get; set; }

      /// <summary>
      /// gets or sets the unit of the raw error values.
      /// </summary>
      public string ErrorUnit { get; set; }
    
    /// <summary>
    /// gets or sets the interval of the resulting error compensation.
    /// </summary>
      public double Interval { get; set; }

    /// <summary>
    /// gets or sets the reference position of the error compensation.
    /// </summary>
      public double ReferencePosition { get; set; }

    /// <summary>
    /// gets or sets the position of the start limit switch.
    /// </summary>
      public double StartPosition { get; set; }

      /// <summary>
      /// gets or sets the unit that the target values are returned in.
      /// </summary>
      public string TargetUnit { get; set; }

  }
}
