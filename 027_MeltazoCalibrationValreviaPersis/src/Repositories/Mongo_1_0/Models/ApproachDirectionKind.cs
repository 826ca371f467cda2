/*
 * Persisted approach direction; Forward is 0 and so is the default for an unset value.
 */
namespace Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models
{
  public enum ApproachDirectionKind
  {
    Forward,
    Reverse
  }
}
