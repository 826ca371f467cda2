/*
 * One tolerance level with an optional lower and upper Measurement bound, and Test checks a value
 * against it.
 */
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.Model.Interface
{
    public interface ITolerance
    {
        string Level { get; set; }
        Measurement? LowerThreshold { get; set; }
        Measurement? UpperThreshold { get; set; }
        bool Test(Measurement value);
    }
}
