namespace Meltazo.Calibration.UnitService.Interface.Constants
{
    /// <summary>
    /// UI extension site constants
    /// </summary>
    public class UIExtensionSiteNames
    {
    }
}
