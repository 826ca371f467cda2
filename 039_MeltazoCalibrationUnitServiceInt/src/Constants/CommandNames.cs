namespace Meltazo.Calibration.UnitService.Interface.Constants
{
    /// <summary>
    /// Command name constants
    /// </summary>
    public class CommandNames
    {
    }
}
