/*
 * Holds separate read-write integer precision values for X and Y.
 */
namespace Meltazo.Calibration.Valrevia.Infrastructure.Interfaces
{
    public interface ISupportCustomPrecision
    {
        int PrecisionX { get; set; }

        int PrecisionY { get; set; }
    }
}
