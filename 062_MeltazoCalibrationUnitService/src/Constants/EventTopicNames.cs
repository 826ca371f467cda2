namespace Meltazo.Calibration.UnitService.Constants
{
    /// <summary>
    /// fully qualified names of the event topics this module publishes.
    /// </summary>
    public class EventTopicNames : Meltazo.Calibration.UnitService.Interface.Constants.EventTopicNames
    {
    }
}
