namespace Meltazo.Calibration.UnitService.Interface.Constants
{
    /// <summary>
    /// Workspace name constants
    /// </summary>
    public class WorkspaceNames
    {
    }
}
