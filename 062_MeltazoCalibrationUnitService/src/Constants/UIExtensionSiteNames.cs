namespace Meltazo.Calibration.UnitService.Constants
{
    /// <summary>
    /// fully qualified names of the extension sites this module provides.
    /// </summary>
    public class UIExtensionSiteNames : Meltazo.Calibration.UnitService.Interface.Constants.UIExtensionSiteNames
    {
    }
}
