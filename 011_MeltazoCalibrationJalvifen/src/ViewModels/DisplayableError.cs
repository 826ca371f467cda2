/*
 * Plain data holder for a measured error value, its laser status and a missed flag; it raises no
 * change notifications.
 */
using Meltazo.Calibration.Jalvifen.Models;
using Meltazo.Calibration.Laser;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Jalvifen.ViewModels
{
    public class DisplayableError
    {
        public Measurement Value { get; set; }
        public LaserErrorStatus LaserStatus { get; set; }
        public bool IsMissed { get; set; }
    }
}
