/*
 * Holds one merged measurement sample that combines launch-side readings (distance, pitch, yaw,
 * signal) with receiver-side readings (roll, straightness, battery, absolute angles), and can
 * express its straightness and distance as a 3D point.
 */
using System.Windows.Media.Media3D;

namespace Meltazo.Calibration.Devices.XM
{
    [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1815:OverrideEqualsAndOperatorEqualsOnValueTypes")]
    public struct XM60Frame
    {
        public int SignalStrength { get; set; }

        public double Distance { get; set; }

        public double Pitch { get; set; }

        public double Yaw { get; set; }

        public LaunchStatus LaunchStatus { get; set; }

        public double Roll { get; set; }

        public double StraightnessX { get; set; }

        public double StraightnessY { get; set; }

        public double Intensity { get; set; }

        public ReceiverStatus ReceiverStatus { get; set; }

        /// <summary>
        /// Set from the synchronizer's state when the frame is assembled, which happens after that
        /// pair's sync counts have been compared.
        /// </summary>
        public bool IsSynchronized { get; set; }

        public double BatteryLevel { get; set; }

        public double AbsolutePitch { get; set; }

        public double AbsoluteYaw { get; set; }

        public double LaunchTemperature { get; set; }

        public double ReceiverTemperature { get; set; }

        /// <summary>
        /// Maps StraightnessX to X, StraightnessY to Y and Distance to Z with no scaling, so the
        /// point keeps whatever units those properties hold.
        /// </summary>
        public Point3D ToPoint3D()
        {
            return new Point3D(this.StraightnessX, this.StraightnessY, this.Distance);
        }
    }
}
