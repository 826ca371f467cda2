/*
 * Holds a servo level, a step level and two gains as plain settable integers.
 */
namespace Meltazo.Calibration.Devices.XM.RollTuning
{
    public class XM60RollParameters
    {
        public int ServoLevel { get; set; }
        
        public int StepLevel { get; set; }

        public int Gain1 { get; set; }

        public int Gain2 { get; set; }
    }
}
