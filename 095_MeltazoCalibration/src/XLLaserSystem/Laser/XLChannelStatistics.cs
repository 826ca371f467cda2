/*
 * Groups one laser channel's streaming counters as plain settable properties with no locking, so
 * callers must coordinate any access from different threads.
 */
namespace Meltazo.Calibration.XLLaserSystem.Laser
{
    /// <summary>
    /// Streaming diagnostics of one laser channel, counted by <see cref="XLChannelSource"/>.
    /// </summary>
    public class XLChannelStatistics
    {
        public long PacketsReceived { get; set; }

        public int PacketTagErrors { get; set; }

        public int PacketSequenceErrors { get; set; }

        public int PacketSyncErrors { get; set; }

        public int CountErrors { get; set; }

        public int CommunicationErrors { get; set; }

        public long FifoLength { get; set; }

        public long MaxFifoLength { get; set; }

        /// <summary>
        /// All eight values go back to zero, including MaxFifoLength, so the high-water mark
        /// restarts along with the counts.
        /// </summary>
        public void Clear()
        {
            PacketsReceived = 0;
            PacketTagErrors = 0;
            PacketSequenceErrors = 0;
            PacketSyncErrors = 0;
            CountErrors = 0;
            CommunicationErrors = 0;
            FifoLength = 0;
            MaxFifoLength = 0;
        }
    }
}
