namespace Meltazo.Calibration.UnitService.Constants
{
    /// <summary>
    /// fully qualified names of the workspace items this module maintains.
    /// </summary>
    public class WorkspaceNames : Meltazo.Calibration.UnitService.Interface.Constants.WorkspaceNames
    {
    }
}
