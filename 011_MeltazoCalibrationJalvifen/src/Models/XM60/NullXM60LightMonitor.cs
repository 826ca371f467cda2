/*
 * Overrides both packet-processing methods and the failure notice with empty bodies, so packets
 * are neither recorded nor checked and no failure is signalled.
 */
using Meltazo.Calibration.Devices.XM;

namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    internal class NullXM60LightMonitor : XM60LightMonitor
    {
        public override void Process(LaunchPacket[] buffer, int offset, int count)
        {
        }
        public override void Process(ReceiverPacket[] buffer, int offset, int count)
        {
        }

        public override void NotifyFailed()
        {
        }
    }
}
