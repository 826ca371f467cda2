/*
 * Holds the X and Y straightness values returned by StraightnessScaling.
 */
namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    public class ScaledStraightness
    {
        public int X { get; set; }
        public int Y { get; set; }
    }
}
