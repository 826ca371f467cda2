/*
 * Drives XM60 readings through a test and works out how the laser's axes map onto the machine's
 * axes. Sign detection takes a home reading, detects the move along X, Y and Z in turn, and
 * rejects moves that are not perpendicular. It then builds an orientation record from the detected
 * directions, asking the user to confirm when axes were skipped, stores the record's transpose on
 * the laser, and publishes the axis under test. Triggering records one error per selected channel
 * from each reading. Calibration runs roll tuning and stores an alignment snapshot in the current
 * test document.
 */
namespace Meltazo.Calibration.Jalvifen.Models.TestRunner
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Linq;
    using System.Threading;
    using System.Threading.Tasks;
    using System.Globalization;
    using System.Windows.Media.Media3D;

    using Infrastructure;
    using Jalvifen.Models.XM60;

    using Meltazo.Calibration.Devices.Infrastructure;
    using Meltazo.Calibration.Laser;

    using Microsoft.Practices.Prism.PubSubEvents;
    using Services;
    using Views.XM60;

    /// <summary>
    /// Test runner for XM60 systems
    /// </summary>
    public class XM60TestRunner : TestRunnerBase
    {
        private readonly IXM60LaserSystem m_laser;
        private readonly IDisplaySignDetectionProgressViewModel m_progress;
        private readonly IShowBusy m_showBusy;
        private readonly IEventAggregator m_eventAggregator;
        private readonly ITestDocumentService m_testDocumentService;
        private readonly IDelay m_delay;

        public XM60TestRunner(IXM60LaserSystem laser, IDisplaySignDetectionProgressViewModel progress, IShowBusy showBusy, IEventAggregator eventAggregator, ITestDocumentService testDocumentService, IDelay delay)
            : base(laser)
        {
            Guard.ArgumentNotNull(laser);
            Guard.ArgumentNotNull(progress);
            Guard.ArgumentNotNull(showBusy);
            Guard.ArgumentNotNull(eventAggregator);
            Guard.ArgumentNotNull(testDocumentService);
            Guard.ArgumentNotNull(delay);

            m_laser = laser;
            m_progress = progress;
            m_showBusy = showBusy;
            m_eventAggregator = eventAggregator;
            m_testDocumentService = testDocumentService;
            m_delay = delay;
        }

        protected override async Task PerformSignDetection(CancellationToken token)
        {
            // Saved so the finally block can restore the averaging period after detection forces
            // it to zero.
            var currentAveragingPeriod = m_laser.AveragingPeriod;

            m_progress.Initialize();
            try
            {
                TestState = "TestStates_DetectingSignConvention";
                // startup
                m_laser.AveragingPeriod = 0;
                // Detection starts from the default Z orientation, whatever orientation was set
                // before.
                m_laser.OrientationRecord = OrientationRecord.DefaultZOrientation;
                Task<XM60Reading> readingTask = m_laser.TriggerOnNextReadingAsync(token);
                // The busy message appears only if the reading takes longer than 100 ms.
                await DelayedBusy(readingTask, Properties.Resources.Message_AwaitingLaserRead, 100).ConfigureAwaitWithDefault();
                // If the reading faulted quickly, Result throws an AggregateException, which the
                // catch below unwraps.
                Point3D homePoint = readingTask.Result.ToPoint3D();

                // xmove
                XM60AxisSignResult xMove = await new XM60AxisSignDetector(m_laser, m_progress, m_eventAggregator).DetectSignForAnAxis("X", homePoint, Properties.Settings.Default.SignDetection_Threshold, token);

                //ymove
                XM60AxisSignResult yMove = await new XM60AxisSignDetector(m_laser, m_progress, m_eventAggregator).DetectSignForAnAxis("Y", homePoint, Properties.Settings.Default.SignDetection_Threshold, token);
                // Any pair of detected directions whose absolute dot product reaches the
                // IsOrthogonal limit fails the test before the next axis is moved.
                if (!IsOrthogonal(xMove.ActualDirection, yMove.ActualDirection))
                {
                    throw new TestFailedException(Properties.Resources.TestFailure_NonOrtogonalAxisMovement);
                }

                // zmove
                var zMove = await new XM60AxisSignDetector(m_laser, m_progress, m_eventAggregator).DetectSignForAnAxis("Z", homePoint, Properties.Settings.Default.SignDetection_Threshold, token);
                if (!IsOrthogonal(xMove.ActualDirection, zMove.ActualDirection) || !IsOrthogonal(yMove.ActualDirection, zMove.ActualDirection))
                {
                    throw new TestFailedException(Properties.Resources.TestFailure_NonOrtogonalAxisMovement);
                }

                // create orientation
                var unknownAxes = ConfirmationAxis.None;
                // A skipped axis is one with no usable move. Its bit in unknownAxes tells the user
                // which axes to confirm.
                int skippedAxesCount = 0;
                if (xMove.IsSkipped)
                {
                    unknownAxes |= ConfirmationAxis.X;
                    skippedAxesCount++;
                }
                if (yMove.IsSkipped)
                {
                    unknownAxes |= ConfirmationAxis.Y;
                    skippedAxesCount++;
                }
                if (zMove.IsSkipped)
                {
                    unknownAxes |= ConfirmationAxis.Z;
                    skippedAxesCount++;
                }

                // With no measured axis, no orientation can be built.
                if (skippedAxesCount == 3)
                {
                    throw new TestFailedException(Properties.Resources.Error_IndeterminateAxes);
                }

                OrientationRecord orientationRecord;
                // With only one measured axis, cross products cannot fill the other two, so a
                // default orientation is chosen from that axis alone.
                if (skippedAxesCount == 2)
                {
                    orientationRecord = DetermineDefaultOrientation(xMove, yMove, zMove);
                }
                else
                {
                    orientationRecord = CreateOrientationRecord(xMove, yMove, zMove);
                }

                if (skippedAxesCount > 0)
                {
                    orientationRecord = await m_progress.ConfirmXM60Orientation(unknownAxes, orientationRecord, token);
                }

                // The laser holds the transpose of the detected record, while NotifyAxisDetected
                // transposes it again for the test document.
                m_laser.OrientationRecord = orientationRecord.CreateTranspose();

                // A mismatched axis is accepted either silently when AutoDetectAxis is set or
                // after the user agrees. Refusal ends detection as a cancellation.
                if (!DetectedAxisMatchesExpected())
                {
                    if (!ConfirmAxisUnderTestChange())
                    {
                        throw new OperationCanceledException();
                    }
                }

                NotifyAxisDetected();
            }
            catch (AggregateException aggregateException)
            {
                // Unwrap poorly implemented async TaskCanceledException from inner exception
                throw aggregateException.InnerException;
            }
            finally
            {
                // Runs on success and failure alike, so the laser never keeps the zero averaging
                // period.
                m_laser.AveragingPeriod = currentAveragingPeriod;
                m_progress.NotifyComplete();
            }
            // Reached only on success. It waits one averaging period in milliseconds, so 0.5 s
            // gives 500 ms.
            await m_delay.Delay((int)(currentAveragingPeriod * 1000));
        }

        /// <summary>
        /// Called when exactly two axes were skipped. The moved axis's Z component must be at least
        /// 0.5 in size, and its sign picks the positive or negative default. For example, an X move
        /// of (0.1, 0, 0.9) gives DefaultXOrientation.
        /// </summary>
        private static OrientationRecord DetermineDefaultOrientation(XM60AxisSignResult xMove, XM60AxisSignResult yMove, XM60AxisSignResult zMove)
        {
            OrientationRecord orientationRecord;

            if (!xMove.IsSkipped)
            {
                if (Math.Abs(xMove.ActualDirection.Z) < 0.5)
                {
                    throw new TestFailedException(Properties.Resources.Error_IndeterminateAxes);
                }

                orientationRecord = (xMove.ActualDirection.Z > 0) ? OrientationRecord.DefaultXOrientation : OrientationRecord.DefaultNegativeXOrientation;
            }
            else if (!yMove.IsSkipped)
            {
                if (Math.Abs(yMove.ActualDirection.Z) < 0.5)
                {
                    throw new TestFailedException(Properties.Resources.Error_IndeterminateAxes);
                }

                orientationRecord = (yMove.ActualDirection.Z > 0) ? OrientationRecord.DefaultYOrientation : OrientationRecord.DefaultNegativeYOrientation;
            }
            else
            {
                if (Math.Abs(zMove.ActualDirection.Z) < 0.5)
                {
                    throw new TestFailedException(Properties.Resources.Error_IndeterminateAxes);
                }

                orientationRecord = (zMove.ActualDirection.Z > 0) ? OrientationRecord.DefaultZOrientation : OrientationRecord.DefaultNegativeZOrientation;
            }

            return orientationRecord;
        }

        private bool ConfirmAxisUnderTestChange()
        {
            // The user is shown the axis name detected from the laser's test vector next to the
            // axis named in the test document.
            return m_progress.ConfirmAxisUnderTestChange(CalculateAxisName(m_laser.OrientationRecord.TestVector), m_testDocumentService.Axis.AxisName);
        }

        private bool DetectedAxisMatchesExpected()
        {
            return m_testDocumentService.Axis.AxisName == CalculateAxisName(m_laser.OrientationRecord.TestVector) || m_testDocumentService.TestMethod.AutoDetectAxis;
        }

        void NotifyAxisDetected()
        {
            m_eventAggregator.GetEvent<AxisUnderTestChangedEvent>().Publish(CalculateAxisName(m_laser.OrientationRecord.TestVector));
            // The primary channel name is copied after the orientation is set, because the laser's
            // primary channel may depend on it.
            m_testDocumentService.PrimaryChannelName = m_laser.PrimaryChannel.ChannelName;
            OrientationRecord transposed = m_laser.OrientationRecord.CreateTranspose();
            m_testDocumentService.Current.OrientationRecord = string.Format(CultureInfo.InvariantCulture, "{0} {1} {2}", transposed.X, transposed.Y, transposed.Z);
        }

        /// <summary>
        /// Returns the first nonzero component in the order X, Y, Z. For example, (0, -1, 0) gives
        /// "Y", and a zero vector falls through to "Z".
        /// </summary>
        static string CalculateAxisName(Vector3D testVector)
        {
            if (testVector.X != 0)
                return "X";
            if (testVector.Y != 0)
                return "Y";
            return "Z";

        }

        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "ErrorIndeterminateAxes")]
        [SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "TestFailuresStraightnessMovesNonOrthogonal")]
        private static OrientationRecord CreateOrientationRecord(XM60AxisSignResult xMove, XM60AxisSignResult yMove, XM60AxisSignResult zMove)
        {
            Vector3D xVector = xMove.ActualDirection;
            Vector3D yVector = yMove.ActualDirection;
            Vector3D zVector = zMove.ActualDirection;

            if (xMove.MachineDirection == DirectionSense.Negative)
            {
                xVector.Negate();
            }

            if (yMove.MachineDirection == DirectionSense.Negative)
            {
                yVector.Negate();
            }

            if (zMove.MachineDirection == DirectionSense.Negative)
            {
                zVector.Negate();
            }

            if (zMove.IsSkipped)
            {
                zVector = Vector3D.CrossProduct(xVector, yVector);
            }

            if (xMove.IsSkipped)
            {
                xVector = Vector3D.CrossProduct(yVector, zVector);
            }

            if (yMove.IsSkipped)
            {
                yVector = Vector3D.CrossProduct(zVector, xVector);
            }

            return new OrientationRecord { X = new Vector3D(xVector.X, xVector.Y, xVector.Z), Y = new Vector3D(yVector.X, yVector.Y, yVector.Z), Z = new Vector3D(zVector.X, zVector.Y, zVector.Z) };
        }

        protected override async Task CaptureFirstTarget(Target target, TriggerSettings settings, CancellationToken token)
        {
            XM60Reading reading = await m_laser.TriggerAsync(target.Value, settings, token, this).ConfigureAwaitWithDefault();
            // Unlike the XL80 runner, no sign detection happens here; orientation comes from
            // PerformSignDetection.
            OnFirstTargetCaptured(target, reading.Status);
        }

        protected override async Task OnOverrunDetected(Target target, double overrun, CancellationToken token)
        {
            // The trigger width is 40% of the overrun, and the reading is discarded.
            var captureSettings = new TriggerSettings { TriggerMode = "PositionBased", TriggerWidth = 0.4 * overrun };
            await m_laser.TriggerAsync(target.Value, captureSettings, token, new Progress<double>()).ConfigureAwaitWithDefault();
        }

        protected override async Task PerformTrigger(int targetIndex, TriggerSettings settings, CancellationToken token)
        {
            var target = TestDocument.TestMethod.TargetSequence[targetIndex];
            try
            {
                var reading = await m_laser.TriggerAsync(target.Value, settings, token, this).ConfigureAwaitWithDefault();
                RecordError(reading, target);
            }
            catch (TriggerMissedException)
            {
                RecordMissedPoint(target);
            }
            // Reached only after a point is recorded or missed; any other exception propagates and
            // leaves IsTriggering unchanged.
            IsTriggering = false;
        }

        protected override async Task PerformCalibration(CancellationToken token)
        {
            // Saved so the earlier state can be shown again after tuning, though only when tuning
            // succeeds.
            string currentState = TestState;
            TestState = "TestStates_Calibration";
            try
            {
                var task = m_laser.PerformRollTuning(token);
                m_showBusy.Message = Properties.Resources.Message_PerformingRollTuning;
                m_showBusy.Show(task);
                await task.ConfigureAwaitWithDefault();
                // The snapshot is read from the laser only after tuning completes, so it reflects
                // the tuned state.
                m_testDocumentService.Current.AlignmentRecord = new XM60AlignmentRecord
                     {
                         BatteryChargeRemaining = m_laser.BatteryChargeRemaining,
                         Intensity = m_laser.Intensity,
                         SignalStrength = m_laser.SignalStrength,
                         AbsolutePitch = m_laser.AbsolutePitch,
                         AbsoluteYaw = m_laser.AbsoluteYaw,
                         Roll = m_laser.Roll,
                         StraightnessX = m_laser.StraightnessX,
                         StraightnessY = m_laser.StraightnessY
                     };
                TestState = currentState;
            }
            catch (OperationCanceledException)
            {
                // Cancellation passes through unwrapped, so callers can tell it apart from a
                // tuning failure.
                throw;
            }
            catch (Exception ex)
            {
                throw new TestFailedException(Properties.Resources.Error_RollTuningFailed, ex);
            }
        }

        private void RecordError(XM60Reading reading, Target target)
        {
            // Each selected channel gets its own error entry from the same reading and status.
            foreach (var channelInformation in m_laser.SelectedChannels)
            {
                var error = reading.Channel(channelInformation.ChannelName);
                RecordError(target, error, channelInformation, reading.Status);
            }
        }

        /// <summary>
        /// Shows the busy indicator only when the task outlasts the timeout, so quick tasks cause
        /// no flicker. A canceled task ends in TaskCanceledException even when it finished before
        /// the timeout.
        /// </summary>
        private async Task DelayedBusy(Task task, string message, int timeout)
        {
            Task timeoutTask = m_delay.Delay(timeout);
            await Task.WhenAny(timeoutTask, task).ConfigureAwaitWithDefault();
            if (!task.IsCompleted)
            {
                m_showBusy.Message = message;
                m_showBusy.Show(task);
                await task;
            }
            if (task.IsCanceled)
            {
                throw new TaskCanceledException();
            }
        }

        static bool IsOrthogonal(Vector3D move1, Vector3D move2)
        {
            // The absolute dot product of the two moves must be below this constant for them to
            // count as perpendicular.
            return Math.Abs(Vector3D.DotProduct(move1, move2)) < 0.08715574274;
        }
    }
}
