/*
 * Drives XL80 laser readings through a test: it captures the first target, triggers a reading at
 * each target, and records either the error or a missed point. It also corrects the laser's sign
 * convention when the measured direction disagrees with the direction the target sequence implies.
 * That correction comes from one of three paths. With a position-based trigger and a nonzero
 * overrun, detection runs before the run from the overrun. With a position-based trigger and zero
 * overrun in linear mode, detection runs at the first target. For other trigger modes in linear
 * mode, the second reading is checked.
 */
namespace Meltazo.Calibration.Jalvifen.Models.TestRunner
{
    using System;
    using System.Linq;
    using System.Threading;
    using System.Threading.Tasks;

    using Jalvifen.Api;

    using Meltazo.Calibration.Devices.Infrastructure;
    using Meltazo.Calibration.Laser;

    /// <summary>
    /// Test runner for XL80 systems
    /// </summary>
    public class XL80TestRunner : TestRunnerBase
    {
        /// <summary>
        /// Kept under the XL-specific interface so that DetectSignAsync, ToggleSign and
        /// MeasurementMode can be used; the base class receives the same instance.
        /// </summary>
        readonly IXLLaserSystem m_laser;

        public XL80TestRunner(IXLLaserSystem laser)
            : base(laser)
        {
            m_laser = laser;
        }

        protected override async Task PerformSignDetection(CancellationToken token)
        {
            // Overrun-based detection needs a position-based trigger and a nonzero overrun; in the
            // other cases the sign is handled at the first target or the second reading instead.
            if (TestDocument.TestMethod.TriggerSettings.TriggerMode != "PositionBased")
            {
                return;
            }

            if (TestDocument.TestMethod.Overrun == 0)
                return;

            TestState = "TestStates_AwaitingOverrun";
            await PerformSignDetectionFromOverrun(token);
        }

        async Task PerformSignDetectionFromOverrun(CancellationToken token)
        {
            var target = TestDocument.TestMethod.TargetSequence.First();
            // Only the first target sets the expected sign: a reverse approach expects -1, and any
            // other approach expects +1.
            var expectedSign = (target.ApproachDirection == ApproachDirectionKind.Reverse) ? -1 : 1;
            // The detection width is half the overrun, so an overrun of 2 gives a width of 1.
            var detectionTriggerWidth = 0.5 * TestDocument.TestMethod.Overrun;
            var result = await m_laser.DetectSignAsync(target.Value, detectionTriggerWidth, token).ConfigureAwaitWithDefault();
            // The sign is toggled only on a mismatch, so a laser whose sign already matches is
            // left unchanged.
            if (result != expectedSign)
                m_laser.ToggleSign();
        }

        protected override async Task OnOverrunDetected(Target target, double overrun, CancellationToken token)
        {
            // The trigger width is 40% of the overrun, so an overrun of 2 gives 0.8. The reading
            // is discarded, and a fresh Progress is passed instead of this runner.
            var captureSettings = new TriggerSettings { TriggerMode = "PositionBased", TriggerWidth = 0.4 * overrun };
            await m_laser.TriggerAsync(target.Value, captureSettings, token, new Progress<double>()).ConfigureAwaitWithDefault();
        }

        async Task PerformSignDetectionFromFirstMove(Target firstTarget, TriggerSettings settings, CancellationToken token)
        {
            // Requires at least two targets. For example, a first target of 0 and a second of 10
            // give +1; equal values give 0, which skips the check below.
            var expectedSign = Math.Sign(TestDocument.TestMethod.TargetSequence[1].Value - firstTarget.Value);
            var detectionTriggerWidth = settings.TriggerWidth;
            var result = await m_laser.DetectSignAsync(firstTarget.Value, detectionTriggerWidth, token).ConfigureAwaitWithDefault();
            if (expectedSign != 0 && result != expectedSign)
                m_laser.ToggleSign();
        }

        protected override async Task CaptureFirstTarget(Target target, TriggerSettings settings, CancellationToken token)
        {
            LaserReading result = await m_laser.TriggerAsync(target.Value, settings, token, this).ConfigureAwaitWithDefault();
            OnFirstTargetCaptured(target, result.Status.ToString());
            // This covers the linear, position-based case with zero overrun, which
            // PerformSignDetection skips. Detection runs only after the first reading has been
            // reported.
            if (m_laser.MeasurementMode == MeasurementMode.Linear && TestDocument.TestMethod.TriggerSettings.TriggerMode == "PositionBased" && TestDocument.TestMethod.Overrun == 0)
            {
                await PerformSignDetectionFromFirstMove(target, settings, token);
            }
        }

        protected override async Task PerformTrigger(int targetIndex, TriggerSettings settings, CancellationToken token)
        {
            var target = TestDocument.TestMethod.TargetSequence[targetIndex];
            try
            {
                var reading = await m_laser.TriggerAsync(target.Value, settings, token, this).ConfigureAwaitWithDefault();

                var valueOf = reading.ValueOf;

                // The sign is checked from the displacement since the first target only in linear
                // mode, only outside position-based triggering, and only at the second target.
                if ((m_laser.MeasurementMode == MeasurementMode.Linear) && (settings.TriggerMode != "PositionBased") && (targetIndex == 1))
                {
                    var firstPosition = TestDocument.TestMethod.TargetSequence.First().Value;
                    double deltaLength = valueOf - firstPosition;
                    int requiredDisplacementDirection = Math.Sign(target.Value - firstPosition);

                    // When the second target equals the first, no direction can be required, so
                    // the reading is recorded as read.
                    if (requiredDisplacementDirection != 0)
                    {
                        int measuredDisplacementSign = Math.Sign(deltaLength);
                        if (requiredDisplacementDirection != measuredDisplacementSign)
                        {
                            m_laser.ToggleSign();
                            // Rebuilds the value as if it had been read with the toggled sign. For
                            // example, a first target of 0, a target of 10 and a reading of -10
                            // give a delta of -10 and a mismatched sign, so the corrected value is
                            // 10.
                            valueOf = deltaLength * -1.0 + TestDocument.TestMethod.TargetSequence.First().Value;
                        }
                    }
                }
                RecordError(target, valueOf, m_laser.PrimaryChannel, reading.Status.ToString());
            }
            catch (TriggerMissedException)
            {
                RecordMissedPoint(target);
            }
            // Reached only after a point is recorded or missed; any other exception propagates and
            // leaves IsTriggering unchanged.
            IsTriggering = false;            
        }
    }
}
