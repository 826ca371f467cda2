using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Meltazo.Calibration.Devices.XM.RollTuning;
using Meltazo.IO;

namespace Meltazo.Calibration.Devices.XM
{
    /// <summary>
    /// Proxy object for tuning the roll.
    /// </summary>
    public class XM60RollProxy : IXM60RollProxy
    {
        /// <summary>
        /// Wrapped device proxy; every gain, servo and diode call here is forwarded to it
        /// unchanged.
        /// </summary>
        readonly IXM60Proxy m_proxy;
        /// <summary>
        /// Current sample request; stays non-null after completion so later Update calls see a
        /// finished task and drop packets.
        /// </summary>
        XM60ReadState m_readState;
        readonly object m_syncObject;

        /// <summary>
        /// Collects samples for one ReadReceiverStreamAsync request and completes its task once the
        /// requested count is reached.
        /// </summary>
        private class XM60ReadState
        {
            private int m_count;
            private List<RollSample> m_samples;
            private TaskCompletionSource<RollSample[]> m_tcs;

            /// <summary>
            /// Initializes a new instance of the <see cref="XM60ReadState"/> class.
            /// </summary>
            /// <param name="count">The count.</param>
            /// <param name="token">The token.</param>
            public XM60ReadState(int count, CancellationToken token)
            {
                m_count = count;
                m_samples = new List<RollSample>(count);
                m_tcs = new TaskCompletionSource<RollSample[]>();
                // Cancelling the token cancels the task even when samples are still arriving;
                // later Write calls then leave the task unchanged.
                token.Register(() => m_tcs.TrySetCanceled());
            }

            /// <summary>
            /// Gets the task completion source.
            /// </summary>
            public TaskCompletionSource<RollSample[]> TaskCompletionSource
            {
                get { return m_tcs; }
            }

            /// <summary>
            /// Writes the specified sample.
            /// </summary>
            /// <param name="sample">The sample.</param>
            public void Write(RollSample sample)
            {
                m_samples.Add(sample);
                // With a count of zero or less the task completes on the first written sample,
                // holding that one sample.
                if (m_samples.Count >= m_count)
                {
                    // TrySetResult leaves the task unchanged when it was already cancelled or
                    // faulted.
                    m_tcs.TrySetResult(m_samples.ToArray());
                }
            }
        }
        /// <summary>
        /// Initializes a new instance of the <see cref="XM60RollProxy" /> class.
        /// </summary>
        /// <param name="proxy">The proxy.</param>
        public XM60RollProxy(IXM60Proxy proxy)
        {
            Guard.ArgumentNotNull(proxy, "proxy");

            m_proxy = proxy;
            m_syncObject = new object();
            // Defaults come from application settings so that RestoreOperatingConditions has
            // values even when nothing assigns this property.
            OperatingConditions = new OperatingConditions
                {
                    GainA = Properties.Settings.Default.GainA,
                    GainB = Properties.Settings.Default.GainB,
                    ServoStep = Properties.Settings.Default.DefaultStepLevel
                };
        }

        /// <summary>
        /// Gets the operating conditions.
        /// </summary>
        public OperatingConditions OperatingConditions { get; set; }

        /// <summary>
        /// Restore values after a tuning procedure
        /// </summary>
        public void RestoreOperatingConditions()
        {
            // Writes gains and servo step back to the device; the servo level is not part of the
            // saved conditions.
            SetGainA(OperatingConditions.GainA);
            SetGainB(OperatingConditions.GainB);
            SetServoStep(OperatingConditions.ServoStep);
        }

        /// <summary>
        /// Call this method to read a count number of samples from the receiver stream. The method returns a Task that will complete when the requested samples have been retrieved.
        /// WARNING: Upon completion of the task the Update() method will no longer get called to process packets from the receiver and all calls to Update() will be disregarded. If you wish to call this method multiple times
        ///  then use the RestartStream() method upon each invocation and upon the final invocation of this method Update() will start getting called again.
        /// </summary>
        /// <param name="count">The count.</param>
        /// <param name="token">The token.</param>
        /// <returns></returns>
        /// <exception cref="System.InvalidOperationException">Unable to start app reading stream when a previous request has not completed.</exception>
        public Task<RollSample[]> ReadReceiverStreamAsync(int count, CancellationToken token)
        {
            // Fast rejection without taking the lock; the check is repeated under the lock because
            // another caller may swap the state in between.
            if (m_readState != null 
                && !m_readState.TaskCompletionSource.Task.IsCompleted) 
            {
                throw new InvalidOperationException();
            }
            lock (m_syncObject) 
            {
                if (m_readState != null 
                    && !m_readState.TaskCompletionSource.Task.IsCompleted) 
                {
                    throw new InvalidOperationException();
                }
                // Replacing the state makes Update fill the new request; a completed earlier
                // request is simply discarded.
                m_readState = new XM60ReadState(count, token);
            }
            return m_readState.TaskCompletionSource.Task;
        }

        /// <summary>
        /// Read gain values from device.
        /// </summary>
        public XM60Gains ReadReceiverGains()
        {
            return m_proxy.ReadGains();
        }        
        
        /// <summary>
        /// After a gain change has been made using the SetGainA or SetGainB method then the stream is stopped and needs restarting in order to pick up the
        /// new gain value. Upon restarting the stream the first 50 packets would still have the old gain values and so need to be ignored.
        /// </summary>
        /// <returns></returns>
        public async Task RestartStream(CancellationToken token)
        {
            // Reads 50 packets and throws them away, because those packets still carry the
            // previous gain values.
            await ReadReceiverStreamAsync(50, token);
        }

        /// <summary>
        /// Set value of gain A.
        /// </summary>
        /// <param name="gain"></param>
        public void SetGainA(int gain)
        {
            m_proxy.SetGainA(gain);
        }

        /// <summary>
        /// Set value of gain B.
        /// </summary>
        /// <param name="gain"></param>
        public void SetGainB(int gain)
        {
            m_proxy.SetGainB(gain);
        }

        /// <summary>
        /// Set the servo level.
        /// </summary>
        /// <param name="servoLevel"></param>
        public void SetServoLevel(int servoLevel)
        {
            m_proxy.SetServoLevel(servoLevel);
        }

        /// <summary>
        /// Set the servo step.
        /// </summary>
        /// <param name="servoStep"></param>
        public void SetServoStep(int servoStep)
        {
            m_proxy.SetServoStep(servoStep);
        }

        /// <summary>
        /// Sets the diode mode.
        /// </summary>
        /// <param name="diode">The diode.</param>
        /// <param name="modulation">The modulation.</param>
        /// <param name="disableBlankingPulse">if set to <c>true</c> [disable blanking pulse].</param>
        public void SetDiodeMode(DiodeSelection diode, ModulationSelection modulation, bool disableBlankingPulse)
        {
            m_proxy.SetDiodeMode(diode, modulation, disableBlankingPulse);
        }

        /// <summary>
        /// Updates the specified packets.
        /// </summary>
        /// <param name="packets">The packets.</param>
        /// <param name="count">The count.</param>
        /// <exception cref="Meltazo.Calibration.Devices.XM.RollTuning.RollTuningException">receiver packet is null</exception>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public void Update(ReceiverPacket[] packets, int count) 
        {
            Guard.ArgumentNotNull(packets, "packets");
            // Packets arriving before any read request are dropped.
            if (m_readState == null) 
            {
                return;
            }
            
            // Count, not packets.Length, bounds the loop, so count must not exceed the array
            // length.
            for (int i = 0; i < count; ++i)
            {
                // Once the request is satisfied, cancelled or faulted, the remaining packets in
                // this batch are dropped.
                if (m_readState.TaskCompletionSource.Task.IsCompleted)
                {
                    // Everything was fetched
                    return;
                }
                ReceiverPacket packet = packets[i];
                if (packet == null)
                {
                    throw new RollTuningException("receiver packet is null");
                }

                // I1, I2 and Roll are copied from the packet; nothing else in it is kept.
                var rollSample = new RollSample { I1 = packet.I1, I2 = packet.I2, RollDifference = packet.Roll };
                m_readState.Write(rollSample);
            }
        }

        /// <summary>
        /// Notifies the detached. Used to cancel all pending tasks sending back a failed task.
        /// </summary>
        public void NotifyDetached() 
        {
            if (m_readState != null) 
            {
                // Faults only a pending request; TrySetException leaves an already completed task
                // unchanged.
                m_readState.TaskCompletionSource.TrySetException(new Meltazo.IO.IOException());
            }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this instance is performing tuning.
        /// </summary>
        /// <value>
        /// <c>true</c> if this instance is performing tuning; otherwise, <c>false</c>.
        /// </value>
        public bool IsPerformingTuning { get; set; }
    }


}
