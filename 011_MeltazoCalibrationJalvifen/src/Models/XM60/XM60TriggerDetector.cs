/*
 * Completes at most one pending trigger request using XM60 readings. TriggerAsync stores a pending
 * XM60TriggerTask, and Process is then called with each reading. Process fails the request on a
 * laser or receiver error, fails it when the trigger reports a miss, and resolves it with the
 * trigger's value once the trigger fires. The shared m_triggerTask field is claimed with
 * Interlocked operations, so exactly one of result, exception or cancellation completes a given
 * request. NotifyXM60Detached fails whatever is pending.
 */
using System;
using System.Diagnostics.CodeAnalysis;
using System.Threading;
using System.Threading.Tasks;
using Meltazo.Calibration.Devices.XM;
using Meltazo.Calibration.Devices.Infrastructure;

namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    public class XM60TriggerDetector : IXM60TriggerDetector
    {
        /// <summary>
        /// Null while nothing is pending. It is set only by a CompareExchange from null and cleared
        /// by whichever completion path claims it.
        /// </summary>
        private XM60TriggerTask m_triggerTask;

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public void Process(XM60Reading reading)
        {
            Guard.ArgumentNotNull(reading,"reading");

            IXM60Trigger trigger;
            // Readings that arrive with no pending request are dropped, not buffered.
            if (!AwaitingTrigger(out trigger))
            {
                return;
            }

            // Status errors are checked before the trigger, so a bad reading never reaches
            // IsTargetMissed or IsTriggerDetected and never feeds the trigger's stability buffer.
            if (IsLaserErrorDetected(reading))
            {
                var message = string.Empty;

                if ((reading.LaunchStatus & (
                    LaunchStatus.LaserError |
                    LaunchStatus.DiodeTripped |
                    LaunchStatus.LaserBeamBreak |
                    LaunchStatus.LaserOverspeed |
                    LaunchStatus.BufferOverflow |
                    LaunchStatus.BadChecksum)) != 0)
                    message = LaunchStatusString(reading.LaunchStatus);

                // Uses the same receiver mask as IsLaserErrorDetected. Example: LaserBeamBreak
                // plus BeamBreak gives the launch beam-break string, a newline, then the receiver
                // beam-break string.
                if ((reading.ReceiverStatus & (ReceiverStatus.LockFailed |
                    ReceiverStatus.NotAvailable |
                    ReceiverStatus.BeamBreak |
                    ReceiverStatus.BufferOverflow |
                    (ReceiverStatus)0x140000)) != 0)
                {
                    if (string.IsNullOrEmpty(message) == false)
                        message += "\n";

                    message += ReceiverStatusString(reading.ReceiverStatus);
                }

                // Completing clears the pending request, so later readings are ignored until
                // TriggerAsync is called again.
                SetException(new TriggerFailedException(message));
            }
            else if (trigger.IsTargetMissed(reading))
            {
                // A miss is checked before detection, so a reading past the trigger's limit fails
                // the request even if it might otherwise have triggered.
                SetException(new TriggerMissedException());
            }
            else if (trigger.IsTriggerDetected(reading))
            {
                SetResult(trigger.TriggeredValue);
            }
        }

        public Task<XM60Reading> TriggerAsync(IXM60Trigger trigger, CancellationToken token)
        {
            var triggerTask = new XM60TriggerTask(trigger);

            // Only one request may be pending. A second call throws while the first stays pending,
            // and the new task is discarded.
            if (Interlocked.CompareExchange(ref m_triggerTask, triggerTask, null) != null)
            {
                throw new InvalidOperationException();
            }

            // A cancel only takes effect while this request is still the pending one. The
            // registration is removed once the request completes.
            var registration = token.Register(() =>
            {
                // If the token is already cancelled, Register runs this callback at once and the
                // returned task is already cancelled. If Process has already claimed the request,
                // the compare fails and nothing happens.
                if (Interlocked.CompareExchange(ref m_triggerTask, null, triggerTask) == triggerTask)
                {
                    triggerTask.TrySetCanceled();
                }
            });
            triggerTask.Task.ContinueWith(t => registration.Dispose(), TaskContinuationOptions.ExecuteSynchronously);

            return triggerTask.Task;
        }

        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "TestFailuresLaserDetached")]
        public void NotifyXM60Detached()
        {
            // Does nothing when no request is pending.
            SetException(new TriggerFailedException("XM60Status_LaunchLaserError"));
        }

        /// <summary>
        /// The first set flag in this order wins, so only one launch string is returned. Preheating
        /// and LaserUnstable are tested here even though the caller's mask omits them, so when set
        /// alongside a masked flag their string is the one reported. The result is empty when no
        /// listed flag is set.
        /// </summary>
        private static string LaunchStatusString(LaunchStatus status)
        {
            if (status.HasFlag(LaunchStatus.LaserError))
            {
                return "XM60Status_LaunchLaserErrorTestFailed";
            }
            else if (status.HasFlag(LaunchStatus.DiodeTripped))
            {
                return "XM60Status_LaunchDiodeTrippedTestFailed";
            }
            else if (status.HasFlag(LaunchStatus.Preheating))
            {
                return "XM60Status_LaunchPreheatTestFailed";
            }
            else if (status.HasFlag(LaunchStatus.LaserUnstable))
            {
                return "XM60Status_LaunchUnstableTestFailed";
            }
            else if (status.HasFlag(LaunchStatus.LaserBeamBreak))
            {
                return "XM60Status_LaunchBeamBreakTestFailed";
            }
            else if (status.HasFlag(LaunchStatus.LaserOverspeed))
            {
                return "XM60Status_LaunchOverspeedTestFailed";
            }
            else if (status.HasFlag(LaunchStatus.BufferOverflow))
            {
                return "XM60Status_LaunchBufferOverflowTestFailed";
            }
            else if (status.HasFlag(LaunchStatus.BadChecksum))
            {
                return "XM60Status_LaunchBadChecksumTestFailed";
            }
            else
            {
                return "";
            }
        }

        private static string ReceiverStatusString(ReceiverStatus status)
        {
            // Same first-match rule. Any of the four saturation flags gives the single saturation
            // string.
            if (status.HasFlag(ReceiverStatus.NotAvailable))
            {
                return "XM60Status_ReceiverNotAvailableTestFailed";
            }
            else if (status.HasFlag(ReceiverStatus.LockFailed))
            {
                return "XM60Status_ReceiverLockFailedTestFailed";
            }
            else if (status.HasFlag(ReceiverStatus.BeamBreak))
            {
                return "XM60Status_ReceiverBeamBreakTestFailed";
            }
            else if (status.HasFlag(ReceiverStatus.AmbientHigh))
            {
                return "XM60Status_ReceiverAmbientHighTestFailed";
            }
            else if (status.HasFlag(ReceiverStatus.Saturation1A) || status.HasFlag(ReceiverStatus.Saturation1B) ||
                status.HasFlag(ReceiverStatus.Saturation2A) || status.HasFlag(ReceiverStatus.Saturation2B))
            {
                return "XM60Status_ReceiverSaturationTestFailed";
            }
            else if (status.HasFlag(ReceiverStatus.RollSaturation))
            {
                return "XM60Status_ReceiverRollSaturationTestFailed";
            }
            else if (status.HasFlag(ReceiverStatus.BeamLow))
            {
                return "XM60Status_ReceiverBeamLowTestFailed";
            }
            else if (status.HasFlag(ReceiverStatus.BufferOverflow))
            {
                return "XM60Status_ReceiverBufferOverflowTestFailed";
            }
            else if (status.HasFlag(ReceiverStatus.BatteryLow))
            {
                return "XM60Status_ReceiverBatteryLowTestFailed";
            }
            else
            {
                return "";
            }
        }

        [SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "frame")]
        private static bool IsLaserErrorDetected(XM60Reading reading)
        {
            // True as soon as any one listed launch or receiver flag is set; this is the same pair
            // of masks Process uses to build its message.
            return (reading.LaunchStatus & 
                (LaunchStatus.LaserError |
                LaunchStatus.DiodeTripped |
                LaunchStatus.LaserBeamBreak |
                LaunchStatus.LaserOverspeed |
                LaunchStatus.BufferOverflow |
                LaunchStatus.BadChecksum)) != 0 ||
                (reading.ReceiverStatus &
                (ReceiverStatus.LockFailed |
                ReceiverStatus.NotAvailable |
                ReceiverStatus.BeamBreak |
                ReceiverStatus.BufferOverflow |
                (ReceiverStatus)0x140000)) != 0;
        }

        private void SetException(Exception e)
        {
            // Exchange to null atomically claims the request, so a competing SetResult or
            // cancellation sees null or a failed compare. TrySetException also avoids throwing if
            // the task has already completed.
            var triggerTask = Interlocked.Exchange(ref m_triggerTask, null);
            if (triggerTask != null)
            {
                triggerTask.TrySetException(e);
            }
        }

        private void SetResult(XM60Reading value)
        {
            var triggerTask = Interlocked.Exchange(ref m_triggerTask, null);
            if (triggerTask != null)
            {
                triggerTask.TrySetResult(value);
            }
        }

        private void SetCanceled()
        {
            var triggerTask = Interlocked.Exchange(ref m_triggerTask, null);
            if (triggerTask != null)
            {
                triggerTask.TrySetCanceled();
            }
        }

        private bool AwaitingTrigger(out IXM60Trigger trigger)
        {
            trigger = null;

            if (m_triggerTask == null)
            {
                return false;
            }

            // A volatile read of the field. It still runs alongside the null check above, so
            // the second null test is needed.
            var triggerTask = Volatile.Read(ref m_triggerTask);
            if (triggerTask == null)
            {
                return false;
            }

            // The trigger comes from the snapshot just read. If another thread claims the request
            // afterwards, the later SetResult or SetException finds null and does nothing.
            trigger = triggerTask.Trigger;
            return true;
        }
    }
}
