namespace Meltazo.Calibration.Jalvifen.Models.TestRunner
{
    using System;
    using System.Diagnostics.CodeAnalysis;
    using System.Linq;
    using System.Threading;
    using System.Threading.Tasks;
    using TaskExtensions = Meltazo.Calibration.TaskExtensions;
    using Meltazo.Calibration.Devices.Infrastructure;
    using Meltazo.Calibration.Jalvifen.Api;

    public class XL80TimeTriggeredTestRunner : TestRunnerBase
    {
        private IXLLaserSystem m_laser;

        public XL80TimeTriggeredTestRunner(IXLLaserSystem laser)
            : base(laser)
        {
            m_laser = laser;
        }

        #region internals

        /// <summary>
        /// Time-triggered runs skip calibration, preset and overrun. The triggering flag stays on
        /// for the whole sequence.
        /// </summary>
        protected override async Task RunTestInternal(CancellationToken token)
        {
            var target = TestDocument.TestMethod.TargetSequence.First();
            var settings = TestDocument.TestMethod.TriggerSettings;

            await TaskExtensions.ConfigureAwaitWithDefault(PerformSignDetection(token));
            RaiseSignDetectionComplete();

            IsTriggering = true;
            await TaskExtensions.ConfigureAwaitWithDefault(CaptureFirstTarget(target, settings, token));
            var count = TestDocument.TestMethod.TargetSequence.Count;
            for (var i = 1; i < count; i++)
            {
                NextTargetIndex = i;
                PercentComplete = (NextTargetIndex * 100d) / count;
                target = TestDocument.TestMethod.TargetSequence[NextTargetIndex];
                await TaskExtensions.ConfigureAwaitWithDefault(PerformTrigger(NextTargetIndex, settings, token));
            }

            PercentComplete = 100d;
            IsTriggering = false;
        }

        protected override async Task CaptureFirstTarget(Target target, TriggerSettings settings, CancellationToken token)
        {
            // The first capture uses zero dwell and zero period; the other settings are copied
            // from the test method.
            var firstTargetSettings = new TriggerSettings
            {
                TriggerDwell = 0D,
                TriggerPeriod = 0D,
                TriggerLimit = settings.TriggerLimit,
                TriggerMode = settings.TriggerMode,
                TriggerStability = settings.TriggerStability,
                TriggerWidth = settings.TriggerWidth
            };
            var firstReading = await TaskExtensions.ConfigureAwaitWithDefault(
                m_laser.TriggerAsync(target.Value, firstTargetSettings, token, this));
            OnFirstTargetCaptured(target, firstReading.Status.ToString());
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        protected override void OnFirstTargetCaptured(Target target, string status)
        {
            Guard.ArgumentNotNull(target, nameof(target));
            double presetValue;
            // Unlike the base class, only distance mode presets to the target value. The
            // triggering flag and state are left unchanged.
            presetValue = TestDocument.TestMethod.MeasurementMode == MeasurementMode.Linear ?
                target.Value :
                0d;
            LaserSystem.ApplyPreset(presetValue);
            RecordZeroError(target, status);
        }

        protected override Task OnOverrunDetected(Target target, double overrun, CancellationToken token)
        {
            return Task.FromResult(0);
        }

        protected override async Task PerformTrigger(int targetIndex, TriggerSettings settings, CancellationToken token)
        {
            var target = TestDocument.TestMethod.TargetSequence[targetIndex];
            try
            {
                var reading = await TaskExtensions.ConfigureAwaitWithDefault(m_laser.TriggerAsync(target.Value, settings, token, this));
                var value = reading.ValueOf;
                // Sign is checked once, at the second target, and only when the sequence has more
                // than one distinct target value.
                if (m_laser.MeasurementMode == MeasurementMode.Linear &&
                    targetIndex == 1 &&
                    !IsSingleTargetSequence())
                {
                    // handle sign change
                    // if we're doing a distance measurement, then position based triggering will 
                    // (potentially) discard all trigger as normal, but will then need to decide which
                    // end of the measurement to throw away based on sign, affecting the sign of all
                    // subsequent readings
                    // the code below will detect a change in sign between the preset target (0.0)
                    // and the sign of the reading returned for the second target (assuming targetIndex == 1)
                    // if there is a sign inversion between our target and the target position of the second target
                    // it means that we received a trigger for the wrong end of the move - so we toggle the
                    // sign of the hardware to get the correct value returned.
                    // the second part of the condition checks for a sign change. If there is no sign change
                    // then the first reading is the correct one, and we can ignore it (the sign is already correct)
                    var previousValue = TestDocument.TestMethod.TargetSequence.First().Value;
                    // Example: first target 0, target 5, reading -5. The expected sign is + and
                    // the actual sign is -, so the sign is toggled and the value becomes 5.
                    var difference = value - previousValue;
                    var sign1 = Math.Sign(target.Value - previousValue);
                    var sign2 = Math.Sign(difference);
                    if (sign1 != sign2)
                    {
                        m_laser.ToggleSign();
                        // Mirrors the reading about the first target so this point matches the
                        // toggled hardware sign.
                        value = (difference * -1) + TestDocument.TestMethod.TargetSequence.First().Value;
                    }
                }
                RecordError(target, value, m_laser.PrimaryChannel, reading.Status.ToString());
            }
            catch (TriggerMissedException)
            {
                RecordMissedPoint(target);
            }
        }

        private bool IsSingleTargetSequence()
        {
            // True when there is one target or when all targets share one value.
            if (TestDocument.TestMethod.Targets.Count == 1)
            {
                return true;
            }
            var targetsWithCommonValues = from t in TestDocument.TestMethod.Targets
                                          group t by t.Value into g
                                          select g;

            return targetsWithCommonValues.ToList().Count == 1;

        }
        #endregion

        protected override Task PerformSignDetection(CancellationToken token)
        {
            return Task.Delay(0);
        }
    }
}
