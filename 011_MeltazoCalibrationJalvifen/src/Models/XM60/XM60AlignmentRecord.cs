/*
 * Holds XM60 alignment readings: signal strength, intensity, straightness, roll, battery charge,
 * and absolute pitch and yaw. TestDocument stores this as its AlignmentRecord.
 */
namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    public class XM60AlignmentRecord
    {
        public int SignalStrength { get; set; }
        public double Intensity { get; set; }
        public double StraightnessX { get; set; }
        public double StraightnessY { get; set; }
        public double Roll { get; set; }
        public double BatteryChargeRemaining { get; set; }
        public double AbsolutePitch { get; set; }
        public double AbsoluteYaw { get; set; }
    }
}
