/*
 * Enumerates eight descriptive field keys, from MachineName through Notes, for the parsers.
 */
namespace Meltazo.Calibration.Valrevia.Persistence.Parsers
{
  /// <summary>
  /// Parser constants
  /// </summary>
  public enum ParserConstants
  {
    MachineName,
    SerialNumber,
    Date,
    OperatorName,
    AxisName,
    Location,
    Title,
    Notes
  }
}
