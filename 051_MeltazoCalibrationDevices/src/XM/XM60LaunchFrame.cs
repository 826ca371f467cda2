namespace Meltazo.Calibration.Devices.XM
{
    public class XM60LaunchFrame
    {
        public int SignalStrength { get; set; }

        public double Distance { get; set; }

        public double Pitch { get; set; }

        public double Yaw { get; set; }

        public LaunchStatus Status { get; set; }

        /// <summary>
        /// Must equal the receiver frame's SyncCount for the pair to count as synchronized.
        /// </summary>
        public int SyncCount { get; set; }

        public double Temperature { get; set; }
    }
}
