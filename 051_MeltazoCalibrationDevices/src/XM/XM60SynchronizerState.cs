/*
 * Pairs launch frames and receiver frames that arrive through separate calls, tracking with a
 * state object whether the two streams agree. Each public Process call takes a lock and hands the
 * frame to the current state, which can call back into the internal action methods to queue
 * frames, clear the queues or switch state. When both queues hold a frame, the oldest of each is
 * dequeued, their sync counts are compared, and a merged XM60Frame is passed to the post-filter
 * callback. A count mismatch is reported to the current state, but the merged frame is still
 * delivered.
 */
using System;
using System.Collections.Concurrent;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.Threading;

namespace Meltazo.Calibration.Devices.XM
{
    /// <summary>
    /// The base methods only check arguments, and OnEntry also traces the state's name, so all
    /// behaviour comes from overrides.
    /// </summary>
    public abstract class SynchronizerState
    {
        protected int TimeoutSyncCount { get; set; } = 200;

        public bool IsSynchronized { get; protected set; }

        public virtual void Process(XM60FrameSynchronizer action, XM60ReceiverFrame frame)
        {
            Guard.ArgumentNotNull(frame, "frame");
            Guard.ArgumentNotNull(action, "action");
        }

        public virtual void Process(XM60FrameSynchronizer action, XM60LaunchFrame frame)
        {
            Guard.ArgumentNotNull(action, "action");
        }

        public virtual void Unsynchronized(XM60FrameSynchronizer action)
        {
            Guard.ArgumentNotNull(action, "action");
        }

        public virtual void OnEntry(XM60FrameSynchronizer action)
        {
            Guard.ArgumentNotNull(action, "action");
            // ToString gives the runtime type name unless overridden, so the trace shows which
            // state was entered.
            Trace.WriteLine("Enter SynchronizationState: " + ToString());
        }
    }

    public class XM60FrameSynchronizer
    {
        private SynchronizerState m_state;

        private ConcurrentQueue<XM60ReceiverFrame> m_receiverQueue;

        private ConcurrentQueue<XM60LaunchFrame> m_launchQueue;

        private Action<XM60Frame> m_postFilter;

        /// <summary>
        /// Serialises both Process overloads, so state changes and pairing handle one frame at a
        /// time even when the two streams arrive on different threads.
        /// </summary>
        private volatile object m_syncObject = new object();

        public XM60FrameSynchronizer(Action<XM60Frame> postFilter)
        {
            // The first state is assigned directly, so its OnEntry is not called.
            m_state = new UnsynchronizedState();
            m_receiverQueue = new ConcurrentQueue<XM60ReceiverFrame>();
            m_launchQueue = new ConcurrentQueue<XM60LaunchFrame>();
            // Invoked for each pair that ProcessFrame completes, still inside the calling Process
            // lock, so a slow callback holds up the other stream.
            m_postFilter = postFilter;
        }

        public bool IsSynchronized
        {
            get
            {
                return m_state.IsSynchronized;
            }
        }

        [SuppressMessage("Microsoft.Globalization", "CA1305:SpecifyIFormatProvider", MessageId = "System.String.Format(System.String,System.Object)")]
        public void Process(XM60ReceiverFrame frame)
        {
            lock (m_syncObject)
            {
                m_state.Process(this, frame);
            }
        }

        [SuppressMessage("Microsoft.Globalization", "CA1305:SpecifyIFormatProvider", MessageId = "System.String.Format(System.String,System.Object)")]
        public void Process(XM60LaunchFrame frame)
        {
            lock (m_syncObject)
            {
                m_state.Process(this, frame);
            }
        }

        internal void ResetAction()
        {
            // Swaps in empty queues, dropping any unpaired frames so pairing restarts from new
            // input.
            Interlocked.Exchange(ref m_launchQueue, new ConcurrentQueue<XM60LaunchFrame>());
            Interlocked.Exchange(ref m_receiverQueue, new ConcurrentQueue<XM60ReceiverFrame>());
        }

        /// <summary>
        /// The state is swapped before OnEntry runs, so anything OnEntry does through this
        /// synchronizer already sees the new state.
        /// </summary>
        internal void UpdateStateAction(SynchronizerState state)
        {
            m_state = state;
            m_state.OnEntry(this);
        }

        internal void ProcessAction(XM60ReceiverFrame frame)
        {
            // Pairs at most one frame per call: if no launch frame is waiting, this frame stays
            // queued until the next launch frame arrives.
            m_receiverQueue.Enqueue(frame);

            if (m_launchQueue.Count > 0)
            {
                ProcessFrame();
            }
        }

        internal void ProcessAction(XM60LaunchFrame frame)
        {
            m_launchQueue.Enqueue(frame);

            if (m_receiverQueue.Count > 0)
            {
                ProcessFrame();
            }
        }

        /// <summary>
        /// Queued without attempting a pair, so it is consumed when the next launch frame arrives;
        /// unless that frame's count is also 0xFFFF, the pair counts as a mismatch.
        /// </summary>
        internal void InsertNotAvailableReceiverFrame()
        {
            m_receiverQueue.Enqueue(XM60ReceiverFrame.NotAvailableReceiverFrame);
        }

        private void ProcessFrame()
        {
            XM60ReceiverFrame receiverFrame;
            // Both dequeues depend on the caller having just enqueued on one side and confirmed
            // the other side is non-empty.
            m_receiverQueue.TryDequeue(out receiverFrame);

            XM60LaunchFrame launchFrame;
            m_launchQueue.TryDequeue(out launchFrame);

            // Frames pair in arrival order, not by sync count, so a mismatch is reported but the
            // pair is still merged.
            if (receiverFrame.SyncCount != launchFrame.SyncCount)
            {
                // Logged only while the state reports synchronized, so repeated mismatches while
                // already unsynchronized add no trace lines.
                if (m_state.IsSynchronized)
                {
                    Trace.WriteLine("Launch sync count: " + launchFrame.SyncCount + " does not match receiver sync count: " + receiverFrame.SyncCount);
                }

                // The frame is built after this call, so its IsSynchronized reflects any state
                // change made here.
                m_state.Unsynchronized(this);
            }

            XM60Frame frame = CreateFrame(receiverFrame, launchFrame);

            m_postFilter.Invoke(frame);
        }

        private XM60Frame CreateFrame(XM60ReceiverFrame receiver, XM60LaunchFrame launch)
        {
            XM60Frame frame = new XM60Frame()
            {
                SignalStrength = launch.SignalStrength,
                Distance = launch.Distance,
                Pitch = launch.Pitch,
                Yaw = launch.Yaw,
                LaunchStatus = launch.Status,

                Roll = receiver.Roll,
                StraightnessX = receiver.StraightnessX,
                StraightnessY = receiver.StraightnessY,
                Intensity = receiver.Intensity,
                ReceiverStatus = receiver.Status,
                IsSynchronized = this.IsSynchronized,
                BatteryLevel = receiver.BatteryChargeRemaining,
                AbsolutePitch = receiver.AbsolutePitch,
                AbsoluteYaw = receiver.AbsoluteYaw
            };

            return frame;
        }
    }
}
