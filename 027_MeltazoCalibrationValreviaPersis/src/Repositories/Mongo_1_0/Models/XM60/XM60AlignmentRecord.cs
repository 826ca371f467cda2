/*
 * Holds one alignment reading as plain settable values. Signal strength and battery level are
 * integers, and intensity, the two straightness values, roll, absolute pitch and absolute yaw are
 * doubles. The class has no behaviour of its own.
 */
namespace Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models.XM60
{
    public class XM60AlignmentRecord
    {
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
