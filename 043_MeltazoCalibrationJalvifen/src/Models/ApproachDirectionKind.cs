/*
 * Two-valued enum: Forward is zero and Reverse is one.
 */
namespace Meltazo.Calibration.Jalvifen.Models
{
    public enum ApproachDirectionKind
    {
        Forward = 0,
        Reverse
    }
}
