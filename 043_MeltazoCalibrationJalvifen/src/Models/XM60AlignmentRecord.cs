/*
 * Stores one alignment reading of signal strength, intensity, straightness, roll, battery level
 * and absolute pitch and yaw, referenced from a test document's AlignmentRecord.
 */
namespace Meltazo.Calibration.Jalvifen.Models
{
    public class XM60AlignmentRecord : Identifiable
    {

        public XM60AlignmentRecord() { }

        public int SignalStrength { get; set; }
        public double Intensity { get; set; }
        public double StraightnessX { get; set; }
        public double StraightnessY { get; set; }
        public double Roll { get; set; }
        public int BatteryLevel { get; set; }
        public double AbsolutePitch { get; set; }
        public double AbsoluteYaw { get; set; }
    }
}
