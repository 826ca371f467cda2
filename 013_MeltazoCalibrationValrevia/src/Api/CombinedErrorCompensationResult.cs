using System;

namespace Meltazo.Calibration.Valrevia.Api
{
  /// <summary>
  /// In case the sign convention is position or there are no positive or negative error values
  /// the error compensation is a simple combined column of the positions and compensated errors. 
  /// </summary>
  public class CombinedErrorCompensationResult
  {
    /// <summary>
    /// gets or sets the combined error compensation.
    /// </summary>
      public double Combined { get; set; }

    /// <summary>
    /// gets or sets the Index.
    /// </summary>
    public int Index { get; set; }
    
    /// <summary>
      /// gets or sets the position of the compensation.
      /// </summary>
      public double Position { get; set; }
  }
}
