/*
 * Enumerates eight parser states in declared order, from Header through Terminate.
 */
namespace Meltazo.Calibration.Valrevia.Persistence.Parsers
{
  /// <summary>
  /// Parser States
  /// </summary>
  public enum ParserStates
  {
    Header,
    UserInfo,
    TargetData,
    Targets,
    Deviations,
    Environment,
    DataPoints,
    Terminate
  }
}
