namespace Meltazo.Calibration.Valrevia.Api
{
  /// <summary>
  /// In case the sign convention is error the error compensation is a more complex
  /// table. 
  /// </summary>
  public class SeparateErrorCompensationResult
  {
    /// <summary>
    /// gets or sets the error compensation of a forward movement.
    /// </summary>
      public double Forward { get; set; }

    /// <summary>
    /// gets or sets the Index.
    /// </summary>
    public int Index { get; set; }

    /// <summary>
      /// gets or sets the position of the error compensation.
      /// </summary>
      public double Position { get; set; }

    /// <summary>
    /// gets or sets the error compensation of a reverse movement.
    /// </summary>
      public double Reverse { get; set; }
  }
}
