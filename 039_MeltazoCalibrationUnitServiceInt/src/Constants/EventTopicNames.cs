namespace Meltazo.Calibration.UnitService.Interface.Constants
{
    /// <summary>
    /// Event topic name constants
    /// </summary>
    public class EventTopicNames
    {
        /// <summary>
        /// Event topic name for Locale Unit Changed
        /// </summary>
        public const string LocaleUnitChanged = "LocaleUnitChanged";
    }
}
