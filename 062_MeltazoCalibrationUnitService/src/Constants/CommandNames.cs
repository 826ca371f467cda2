namespace Meltazo.Calibration.UnitService.Constants
{
    /// <summary>
    /// fully qualified names of the commands this module supplies.
    /// </summary>
    public class CommandNames : Meltazo.Calibration.UnitService.Interface.Constants.CommandNames
    {
    }
}
