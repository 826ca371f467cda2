/*
 * Three choices of direction: forward, reverse, or none.
 */
namespace Meltazo.Calibration.Valrevia.Infrastructure.Constants
{
    public enum GraphDirectionSense
    {
        Forward,
        Reverse,
        Directionless
    }
}
