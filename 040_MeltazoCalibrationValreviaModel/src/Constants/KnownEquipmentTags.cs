/*
 * Two string constants used as equipment tag values.
 */
namespace Meltazo.Calibration.Valrevia.Model.Constants
{
    public class KnownEquipmentTags
    {
        public const string TestHardware = "TestEquipment";
        public const string WeatherStation = "WeatherStation";
    }
}
