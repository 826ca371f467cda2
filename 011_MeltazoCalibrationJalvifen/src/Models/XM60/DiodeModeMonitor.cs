/*
 * Tracks a requested XM diode mode switch and checks incoming receiver packets against the status
 * flags that mode requires. A caller first calls NotifyDiodeModeUpdatedAsync, which stores the
 * required flags and returns a task. Each packet is then passed to Process, which completes that
 * task once a packet carries every required flag. When no switch is pending, Process acts as a
 * check instead: packets flagged QuadrantSensor are skipped, and any other packet lacking the
 * required flags raises InvalidReceiverDiodeSamplingException.
 */
using System;
using System.Windows.Media.Media3D;
using Meltazo.Calibration.Devices.XM;
using System.Threading.Tasks;
using System.Threading;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Jalvifen.Models.XM60
{   
    public class DiodeModeMonitor
    {
        /// <summary>
        /// Starts as Sampling with both Xt1 and Xt2, so packets processed before any switch must
        /// report both diodes.
        /// </summary>
        private ReceiverStatus m_targetState = ReceiverStatus.Sampling | ReceiverStatus.Xt1 | ReceiverStatus.Xt2;
        private TaskCompletionSource<object> m_tcs;

        /// <summary>
        /// Called once the XM is entering it's transition state to complete a state switch.
        /// </summary>
        public Task NotifyDiodeModeUpdatedAsync(DiodeSelection targetMode, CancellationToken token)
        {
            // Only one switch may be awaited at a time, so a second call before the first task
            // finishes throws.
            if (IsPending)
            {
                throw new InvalidOperationException();
            }
            m_tcs = new TaskCompletionSource<object>();

            if (targetMode == DiodeSelection.Xt1)
            {
                m_targetState = ReceiverStatus.Sampling | ReceiverStatus.Xt1;
            }
            else if (targetMode == DiodeSelection.Xt2)
            {
                m_targetState = ReceiverStatus.Sampling | ReceiverStatus.Xt2;
            }
            else
            {
                // Any selection other than Xt1 or Xt2 falls back to requiring both diodes.
                m_targetState = ReceiverStatus.Sampling | ReceiverStatus.Xt1 | ReceiverStatus.Xt2;
            }
            // Cancelling the token cancels the returned task, which also ends the pending state.
            token.Register(() => m_tcs.TrySetCanceled());
            return m_tcs.Task;
        }

        private bool IsPending
        {
            get
            {
                return m_tcs != null && !m_tcs.Task.IsCompleted;
            }
        }

        /// <summary>
        /// Processes a new packet to determine if the target XM state has been met.
        /// </summary>
        /// <param name="packet">The packet to process</param>
        /// <exception cref="InvalidReceiverDiodeSamplingException">On an invalid receiver diode sampling event.</exception>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId="0")]
        public void Process(ReceiverPacket packet)
        {
            Guard.ArgumentNotNull(packet);
            if (!IsPending)
            {
                if (packet.Status.HasFlag(ReceiverStatus.QuadrantSensor))
                {
                    return;
                }
                // HasFlag needs every bit of the target state, so Sampling|Xt1 fails for a packet
                // reporting only Sampling.
                if (!packet.Status.HasFlag(m_targetState))
                {
                    throw new InvalidReceiverDiodeSamplingException();
                }
            }
            else if (((packet.Status & m_targetState) == (m_targetState)))
            {
                // Extra flags on the packet do not prevent completion, because only the required
                // bits are compared.
                m_tcs.TrySetResult(null);
            }
        }
    }
}
