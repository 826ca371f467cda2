namespace Meltazo.Calibration.Devices.XM
{
    /// <summary>
    /// No launch/receiver pairing is known: each launch frame goes out at once beside a
    /// not-available receiver frame, until a receiver frame and a launch frame carry the same
    /// sync count.
    /// </summary>
    public class UnsynchronizedState : SynchronizerState
    {
        private XM60ReceiverFrame m_lastReceiver;

        private XM60LaunchFrame m_lastLaunch;

        public override void OnEntry(XM60FrameSynchronizer action)
        {
            base.OnEntry(action);
            action.ResetAction();
        }

        public override void Process(XM60FrameSynchronizer action, XM60ReceiverFrame frame)
        {
            base.Process(action, frame);

            // The launch frame of this count has already gone out, so the pairs start with the
            // next frames of both sides.
            if (IsMatch(m_lastLaunch?.SyncCount, frame.SyncCount))
            {
                action.UpdateStateAction(new SynchronizedState());
                return;
            }

            m_lastReceiver = frame;
        }

        public override void Process(XM60FrameSynchronizer action, XM60LaunchFrame frame)
        {
            base.Process(action, frame);

            if (IsMatch(m_lastReceiver?.SyncCount, frame.SyncCount))
            {
                var receiver = m_lastReceiver;
                action.UpdateStateAction(new SynchronizedState());
                action.ProcessAction(receiver);
                action.ProcessAction(frame);
                return;
            }

            m_lastLaunch = frame;
            action.InsertNotAvailableReceiverFrame();
            action.ProcessAction(frame);
        }

        private static bool IsMatch(int? held, int syncCount)
        {
            return held == syncCount && syncCount != LaunchPacket.UnsynchronizedPacketSyncCount;
        }
    }

    /// <summary>
    /// Launch and receiver frames are paired in order; a sync count mismatch, or more than
    /// <see cref="SynchronizerState.TimeoutSyncCount"/> launch frames without a receiver frame,
    /// falls back to <see cref="UnsynchronizedState"/>.
    /// </summary>
    public class SynchronizedState : SynchronizerState
    {
        private int m_launchFramesWithoutReceiver;

        public SynchronizedState()
        {
            IsSynchronized = true;
        }

        public override void Process(XM60FrameSynchronizer action, XM60ReceiverFrame frame)
        {
            base.Process(action, frame);
            m_launchFramesWithoutReceiver = 0;
            action.ProcessAction(frame);
        }

        public override void Process(XM60FrameSynchronizer action, XM60LaunchFrame frame)
        {
            base.Process(action, frame);
            if (++m_launchFramesWithoutReceiver > TimeoutSyncCount)
            {
                Unsynchronized(action);
                action.Process(frame);
                return;
            }

            action.ProcessAction(frame);
        }

        public override void Unsynchronized(XM60FrameSynchronizer action)
        {
            base.Unsynchronized(action);
            action.UpdateStateAction(new UnsynchronizedState());
        }
    }
}
