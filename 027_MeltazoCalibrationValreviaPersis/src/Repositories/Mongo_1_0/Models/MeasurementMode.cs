/*
 * Persisted measurement kinds; Linear is 0 and so is the default value.
 */
namespace Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models
{
   public enum MeasurementMode
   {
      Linear,
      Angular,
      StraightnessShort,
      StraightnessLong,
      MultiAxis
   }
}
