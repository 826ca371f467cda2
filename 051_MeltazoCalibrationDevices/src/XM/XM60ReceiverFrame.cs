/*
 * Carries one receiver-side reading, whose SyncCount is compared with a launch frame's before the
 * two are merged into an XM60Frame.
 */
namespace Meltazo.Calibration.Devices.XM
{
    public class XM60ReceiverFrame
    {
        /// <summary>
        /// Single shared placeholder marked by SyncCount 0xFFFF and NotAvailable status; any launch
        /// frame paired with it whose count differs takes the mismatch path, and changing its
        /// properties changes every queued use of it.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA2211:NonConstantFieldsShouldNotBeVisible")]
        public static XM60ReceiverFrame NotAvailableReceiverFrame = new XM60ReceiverFrame() { SyncCount = 0xFFFF, Status = ReceiverStatus.NotAvailable };

        public double Roll { get; set; }

        public double StraightnessX { get; set; }

        public double StraightnessY { get; set; }

        public double Intensity { get; set; }

        public ReceiverStatus Status { get; set; }

        public int SyncCount { get; set; }

        public double BatteryChargeRemaining { get; set; }

        public double AbsolutePitch { get; set; }

        public double AbsoluteYaw { get; set; }

        public double Temperature { get; set; }
    }
}
