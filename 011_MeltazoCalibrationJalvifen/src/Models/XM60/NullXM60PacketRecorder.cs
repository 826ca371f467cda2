/*
 * Packet recorder whose two Record overloads ignore their input and never reach the base checks,
 * so callers can record with no CSV package open.
 */
namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    using Meltazo.Calibration.Devices.XM;

    public class NullXM60PacketRecorder : XM60PacketRecorder
    {
        public NullXM60PacketRecorder()
            : base()
        {
        }

        public override void Record(ReceiverPacket[] buffer, int offset, int count)
        {
        }

        public override void Record(LaunchPacket[] buffer, int offset, int count)
        {
        }
    }
}
