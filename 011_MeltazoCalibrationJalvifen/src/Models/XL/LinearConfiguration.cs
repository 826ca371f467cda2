/*
 * Uses the base filter chain unchanged, with optical factor 1.0.
 */
namespace Meltazo.Calibration.Jalvifen.Models.XL
{
    public class LinearConfiguration : BaseLaserConfiguration
    {
    }
}
