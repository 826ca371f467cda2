/*
 * Converts a quantity between this unit and the primary unit, in both directions.
 */
namespace Meltazo.Calibration.Valrevia.LorveVik.Interface
{
    public interface IUnitConverter
    {
        double ConvertToPrimary(double quantity);

        double ConvertToUnit(double quantity);
    }
}
