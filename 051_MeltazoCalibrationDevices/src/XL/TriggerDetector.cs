/*
 * Turns a stream of laser frames into the completion of one awaited trigger. TriggerAsync arms the
 * detector by storing a TriggerTask in a shared slot. Each frame passed to Process is then checked
 * for laser errors, a missed target and the trigger condition, in that order, and the first match
 * completes the task with an exception or the triggered value. Completion, cancellation and
 * NotifyDetached all race to swap the slot back to null with Interlocked operations, so only the
 * winner touches the task.
 */
using Meltazo.Calibration.Laser;
using System;
using System.Diagnostics.CodeAnalysis;
using System.Threading;
using System.Threading.Tasks;

namespace Meltazo.Calibration.Devices.XL
{
    /// <summary>
    /// Holds the pending result together with the trigger that Process evaluates, so one slot
    /// reference carries both.
    /// </summary>
    public class TriggerTask : TaskCompletionSource<double>
    {
        private ITrigger m_trigger;

        public TriggerTask(ITrigger trigger)
        {
            Guard.ArgumentNotNull(trigger, nameof(trigger));

            m_trigger = trigger;
        }

        public ITrigger Trigger => m_trigger;
    }

    public class TriggerDetector
    {
        private TriggerTask m_triggerTask;

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public void Process(LaserFrame frame)
        {
            Guard.ArgumentNotNull(frame, nameof(frame));

            ITrigger trigger;
            if (!AwaitingTrigger(out trigger))
            {
                return;
            }

            // Errors are checked before the miss and trigger tests, so a frame showing beam loss
            // fails the wait even if it also meets the trigger.
            if (IsLaserErrorDetected(frame))
            {
                var exception = new Infrastructure.TriggerFailedException(GetLaserErrorString(frame.LaserErrorStatus));
                SetException(exception);
                return;
            }

            if (trigger.IsTargetMissed(frame))
            {
                var exception = new Infrastructure.TriggerMissedException();
                SetException(exception);
                return;
            }

            if (trigger.IsTriggerDetected(frame))
            {
                SetResult(trigger.TriggeredValue);
            }
        }

        /// <summary>
        /// Returns the string for the first set flag in this fixed order; with BeamLoss and
        /// Overflow both set it returns the beam-loss string. Every flag that IsLaserErrorDetected
        /// tests appears here, so the string Process gets is never empty.
        /// </summary>
        private static string GetLaserErrorString(LaserErrorStatus laserErrorStatus)
        {
            if (laserErrorStatus.HasFlag(LaserErrorStatus.BeamLoss))
            {
                return "LaserStatus_BeamLoss";
            }

            if (laserErrorStatus.HasFlag(LaserErrorStatus.CommunicationsError))
            {
                return "LaserStatus_CommunicationsError";
            }

            if (laserErrorStatus.HasFlag(LaserErrorStatus.DataLoss))
            {
                return "LaserStatus_DataLoss";
            }

            if (laserErrorStatus.HasFlag(LaserErrorStatus.NotAvailable))
            {
                return "LaserStatus_NotAvailable";
            }

            if (laserErrorStatus.HasFlag(LaserErrorStatus.Overspeed))
            {
                return "LaserStatus_Overspeed";
            }

            if (laserErrorStatus.HasFlag(LaserErrorStatus.Overflow))
            {
                return "LaserStatus_Overflow";
            }

            if (laserErrorStatus.HasFlag(LaserErrorStatus.Saturation))
            {
                return "LaserStatus_Saturation";
            }

            if (laserErrorStatus.HasFlag(LaserErrorStatus.Unstable))
            {
                return "LaserStatus_Unstable";
            }

            return string.Empty;
        }

        public Task<double> TriggerAsync(ITrigger trigger, CancellationToken token)
        {
            var task = new TriggerTask(trigger);
            // The task is installed only when the slot is empty; a second call while one is
            // pending throws instead of replacing it.
            if (Interlocked.CompareExchange(ref m_triggerTask, task, null) != null)
            {
                throw new InvalidOperationException();
            }
            // If the token is already cancelled, the callback runs at once. The compare-exchange
            // clears the slot only if it still holds this task, so a cancel that loses the race to
            // Process leaves the completed result untouched.
            var registration = token.Register(() =>
            {
                if (Interlocked.CompareExchange(ref m_triggerTask, null, task) == task)
                {
                    task.TrySetCanceled();
                }
            });
            // Disposing the registration once the task ends in any way stops a later cancel from
            // running the callback.
            task.Task.ContinueWith(_ => registration.Dispose(), TaskContinuationOptions.ExecuteSynchronously);
            return task.Task;
        }

        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "TestFailuresLaserDetached")]
        public void NotifyDetached()
        {
            SetException(new Infrastructure.TriggerFailedException("TestFailures_LaserDetached"));
        }

        private static bool IsLaserErrorDetected(LaserFrame frame)
        {
            // Saturation and Unstable are not in this set, so they do not fail a pending trigger.
            return (frame.LaserErrorStatus & (LaserErrorStatus.BeamLoss
                                              | LaserErrorStatus.CommunicationsError
                                              | LaserErrorStatus.DataLoss
                                              | LaserErrorStatus.NotAvailable
                                              | LaserErrorStatus.Overspeed
                                              | LaserErrorStatus.Overflow)) != 0;
        }

        private void SetException(Exception e)
        {
            // Because the task is taken out of the slot before it is completed, at most one of
            // SetException, SetResult and the cancel callback completes it; if nothing is pending,
            // the call does nothing.
            var task = Interlocked.Exchange(ref m_triggerTask, null);
            task?.SetException(e);
        }

        private void SetResult(double value)
        {
            var task = Interlocked.Exchange(ref m_triggerTask, null);
            task?.SetResult(value);
        }

        private bool AwaitingTrigger(out ITrigger trigger)
        {
            trigger = null;
            if (m_triggerTask == null)
            {
                return false;
            }

            // Returns false if the slot was cleared after the first check; otherwise the trigger
            // comes from the task obtained here.
            var task = Interlocked.Exchange(ref m_triggerTask, m_triggerTask);
            if (task == null)
            {
                return false;
            }

            trigger = task.Trigger;
            return true;
        }
    }
}
