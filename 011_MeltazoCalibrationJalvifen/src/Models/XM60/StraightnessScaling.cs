/*
 * Rescales raw X and Y straightness counts by a power of two chosen from intensity: halving above
 * 16384, multiplying weaker signals up to sixteenfold.
 */
namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    public static class StraightnessScaling
    {
        public static ScaledStraightness CalculatedScaledStraightness(int x, int y, int intensity)
        {
            // Widening to long keeps the multiplication itself from overflowing int.
            long scaledX = x;
            long scaledY = y;

            // Intensity 8192 to 16384 inclusive leaves the values unchanged. For example,
            // intensity 3000 with x = 5 gives 20, and halving truncates toward zero, so -3 becomes
            // -1.
            if (intensity > 16384)
            {
                scaledX /= 2;
                scaledY /= 2;
            }
            else if (intensity < 1024)
            {
                scaledX *= 16;
                scaledY *= 16;
            }
            else if (intensity < 2048)
            {
                scaledX *= 8;
                scaledY *= 8;
            }
            else if (intensity < 4096)
            {
                scaledX *= 4;
                scaledY *= 4;
            }
            else if (intensity < 8192)
            {
                scaledX *= 2;
                scaledY *= 2;
            }
            return new ScaledStraightness 
            { 
                X = (int) scaledX, 
                Y = (int) scaledY,
            };
        }
    }
}
