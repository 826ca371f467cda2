/*
 * Runs a calibration test over the document's target sequence, records errors for each laser
 * channel and reports state and progress while it does so. RunTest stores the document and the
 * progress sink, then calls RunTestInternal. That method calibrates, applies a preset, runs sign
 * detection, performs overruns where needed, captures the first target and triggers each later
 * target in order. Derived runners supply the abstract steps and may replace the whole sequence.
 * Errors go into TestDocument.Errors and out through ErrorCaptured, and each state or progress
 * setter pushes a new TestProgress snapshot to the stored sink.
 */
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
    using Meltazo.Calibration.Jalvifen.Properties;

    /// <summary>
    /// This is a common base class for dealing with triggering laser(s), recording values and deal with overrun
    /// The common methods for all laser devices should be held here
    /// We can query the laser itself for things like how many channels we have
    /// The specific behaviour for peculiarities of different laser types
    /// are overridden in the derived classes
    /// </summary>
    public abstract class TestRunnerBase : ITestRunner, IProgress<double>
    {
        /// <summary>
        /// Set by RunTest, and every progress report goes through it, so no state or progress
        /// property may be set before RunTest has stored it.
        /// </summary>
        private IProgress<TestProgress> m_progress;
        private string m_testState;
        private int m_nextTargetIndex;
        private double m_percentComplete;
        private bool m_isTriggering;
        private double m_triggerProgress;

        protected TestRunnerBase(ILaserSystem laser)
        {
            Guard.ArgumentNotNull(laser, nameof(laser));

            LaserSystem = laser;
        }

        /// <summary>
        /// Each event starts with an empty handler, so it can be raised without a null check even
        /// when nothing has subscribed.
        /// </summary>
        public event EventHandler<ErrorCapturedEventArgs> ErrorCaptured = (a, b) => { };
        public event EventHandler<CalibrationEventArgs> CalibrationComplete = (a, b) => { };
        public event EventHandler<EventArgs> SignDetectionComplete = (a, b) => { };

        protected ILaserSystem LaserSystem { get; private set; }

        /// <summary>
        /// Set by RunTest; the run steps and recording methods read the targets, trigger settings
        /// and Errors list from it.
        /// </summary>
        protected TestDocument TestDocument { get; private set; }

        public async Task RunTest(
            TestDocument testDocument,
            CancellationToken token,
            IProgress<TestProgress> progress)
        {
            // Stored before the first TestState assignment because that setter reports through
            // this sink at once.
            m_progress = progress;
            TestDocument = testDocument;
            try
            {
                TestState = "TestStates_TestStarted";
                await RunTestInternal(token);
                TestState = "TestStates_TestCompleted";
            }
            catch (TriggerFailedException ex)
            {
                TestState = "TestStates_TestFailed";
                // The trigger failure's message is used as a key into the resource table, and the
                // text found there becomes the TestFailedException message.
                throw new TestFailedException(Resources.ResourceManager.GetString(ex.Message), ex);
            }
            catch (OperationCanceledException)
            {
                // Cancellation clears the triggering flag and rethrows the exception unwrapped, so
                // callers see OperationCanceledException rather than a test failure.
                TestState = "TestStates_TestAborted";
                IsTriggering = false;
                throw;
            }
            catch (Exception ex)
            {
                TestState = "TestStates_TestFailed";
                // Any other exception is wrapped with its own message and the test is marked
                // failed.
                throw new TestFailedException(ex.Message, ex);
            }
        }

        protected virtual async Task RunTestInternal(CancellationToken token)
        {
            await PerformCalibration(token);

            double presetValue;
            var target = TestDocument.TestMethod.TargetSequence.First();
            // The preset is the first target's value in Linear and MultiAxis modes and zero
            // otherwise; for example, a first target at 50 in Linear mode presets 50.
            presetValue = MeasurementModeSupportsPreset ?
                target.Value :
                0d;

            LaserSystem.ApplyPreset(presetValue);

            var settings = TestDocument.TestMethod.TriggerSettings;
            // Sign detection must finish before any overrun or trigger, and the completion event
            // is raised only after it has finished.
            await TaskExtensions.ConfigureAwaitWithDefault(PerformSignDetection(token));
            RaiseSignDetectionComplete();

            await TaskExtensions.ConfigureAwaitWithDefault(PerformOverrun(target, settings, TestDocument.TestMethod.Overrun, token));
            // The first target always gets an overrun attempt before capture; the loop below
            // covers only the targets from index 1 onwards.
            await TaskExtensions.ConfigureAwaitWithDefault(CaptureFirstTarget(target, settings, token));

            var count = TestDocument.TestMethod.TargetSequence.Count;
            for (var i = 1; i < count; i++)
            {
                NextTargetIndex = i;
                // This is the share of targets already passed; with 5 targets, index 2 gives 40.
                PercentComplete = (NextTargetIndex * 100d) / count;
                target = TestDocument.TestMethod.TargetSequence[NextTargetIndex];

                // An overrun is inserted only where IsOverrunRequired says the approach to this
                // point needs one.
                if (IsOverrunRequired(NextTargetIndex, TestDocument))
                {
                    await TaskExtensions.ConfigureAwaitWithDefault(PerformOverrun(target, settings, TestDocument.TestMethod.Overrun, token));
                }

                TestState = "TestStates_MovingToTarget";
                var targetDifference = 0d;
                if (TestDocument.TestMethod.TargetSequence.Count > i + 1)
                {
                    // The limit is the gap to the following target minus the trigger width, made
                    // non-negative; targets 10 then 25 with a width of 2 give |15 - 2| = 13. The
                    // last target has no successor and keeps 0.
                    targetDifference = Math.Abs(Math.Abs(
                                                    TestDocument.TestMethod.TargetSequence[NextTargetIndex + 1].Value - target.Value) -
                                                settings.TriggerWidth);
                }

                // The same settings variable goes to every PerformTrigger call, with only
                // TriggerLimit changed for each target.
                settings.TriggerLimit = targetDifference;
                await TaskExtensions.ConfigureAwaitWithDefault(PerformTrigger(NextTargetIndex, settings, token));
            }

            PercentComplete = 100d;
        }

        [SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate")]
        protected void RaiseSignDetectionComplete()
        {
            SignDetectionComplete(this, EventArgs.Empty);
        }

        protected abstract Task PerformSignDetection(CancellationToken token);

        protected virtual Task PerformCalibration(CancellationToken token)
        {
            // By default this finishes at once, and derived runners may override it to calibrate
            // before the preset is applied.
            return Task.Delay(0);
        }

        private async Task PerformOverrun(
            Target target,
            TriggerSettings settings,
            double overrun,
            CancellationToken token)
        {
            // does this test runner do overruns
            if (settings.TriggerMode != "PositionBased")
            {
                return;
            }

            // is the feature switched off
            if (overrun == 0d)
            {
                return;
            }

            // The state moves to awaiting overrun while the laser waits for the target value,
            // overrun distance and approach direction. It then moves back to moving before the
            // derived runner's OnOverrunDetected runs.
            TestState = "TestStates_AwaitingOverrun";
            await TaskExtensions.ConfigureAwaitWithDefault(LaserSystem.DetectOverrunAsync(target.Value, overrun, target.ApproachDirection, token));
            TestState = "TestStates_MovingToTarget";
            await OnOverrunDetected(target, overrun, token);
        }

        protected abstract Task CaptureFirstTarget(Target target, TriggerSettings settings, CancellationToken token);

        protected abstract Task PerformTrigger(int targetIndex, TriggerSettings settings, CancellationToken token);

        /// <summary>
        /// True only for Linear and MultiAxis; every other mode presets zero.
        /// </summary>
        protected bool MeasurementModeSupportsPreset =>
            TestDocument.TestMethod.MeasurementMode == MeasurementMode.Linear ||
            TestDocument.TestMethod.MeasurementMode == MeasurementMode.MultiAxis;

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        protected virtual void OnFirstTargetCaptured(Target target, string status)
        {
            Guard.ArgumentNotNull(target, nameof(target));
            double presetValue;
            presetValue = MeasurementModeSupportsPreset ?
                target.Value :
                0d;
            // The preset is applied again at the first target before its zero error is recorded.
            LaserSystem.ApplyPreset(presetValue);
            RecordZeroError(target, status);
            // Clearing the flag does not change the state, so the moving state is set explicitly
            // afterwards.
            IsTriggering = false;
            TestState = "TestStates_MovingToTarget";
        }

        protected abstract Task OnOverrunDetected(Target target, double overrun, CancellationToken token);

        /// <summary>
        ///     Records a zero error. This is used when we capture the first (pre) reading.
        ///     We know this is going to be zero - we just make a note of this in the measured results data
        /// </summary>
        /// <param name="target">
        ///     The target
        /// </param>
        /// <param name="status">
        ///     The status of the reading
        /// </param>
        protected void RecordZeroError(Target target, string status)
        {
            // Writes one entry with value 0 for each selected channel; it is tagged with the
            // current NextTargetIndex when raised.
            foreach (var channel in LaserSystem.SelectedChannels)
            {
                var error = new Error
                {
                    ChannelInformation = channel,
                    Target = target,
                    Value = 0d,
                    IsMissed = false,
                    Status = status
                };
                TestDocument.Errors.Add(error);
                RaiseErrorCaptured(error);
            }
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods")]
        protected void RecordError(Target target, double value, ChannelInformation channel, string status)
        {
            Guard.ArgumentNotNull(target, nameof(target));
            Guard.ArgumentNotNull(channel, nameof(channel));
            // For distance channels the stored value is the deviation from the target: a target of
            // 100 and a reading of 100.003 store 0.003. Other channels keep the raw value.
            if (IsDistance(channel.ChannelName))
            {
                value -= target.Value;
            }

            var error = new Error
            {
                ChannelInformation = channel,
                Target = target,
                Value = value,
                IsMissed = false,
                Status = status
            };
            TestDocument.Errors.Add(error);
            RaiseErrorCaptured(error);
        }

        protected void RecordMissedPoint(Target target)
        {
            // A missed point gets one entry for each selected channel, with IsMissed set and no
            // status.
            foreach (var channel in LaserSystem.SelectedChannels)
            {
                var error = new Error
                {
                    ChannelInformation = channel,
                    Target = target,
                    Value = 0d,
                    IsMissed = true
                };
                TestDocument.Errors.Add(error);
                ErrorCaptured(this, new ErrorCapturedEventArgs() { Error = error, TargetIndex = NextTargetIndex });
            }
        }
        [SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate")]
        protected void RaiseErrorCaptured(Error value)
        {
            ErrorCaptured(this, new ErrorCapturedEventArgs() { Error = value, TargetIndex = NextTargetIndex });
        }

        private static bool IsOverrunRequired(int index, TestDocument document)
        {
            if (index == 0)
            {
                return true; // always need overrun on first target
            }

            var currentTarget = document.TestMethod.TargetSequence[index];
            var previousTarget = document.TestMethod.TargetSequence[index - 1];
            // A repeat of the same target always needs an overrun. A change of target skips it
            // only when travel continues in the approach direction: moving forward from 10 to 20
            // skips it, while moving forward from 20 to 10 needs one. Equal values with different
            // target indices still need one.
            if (currentTarget.TargetIndex != previousTarget.TargetIndex)
            {
                // target has been set to a different value
                if (currentTarget.ApproachDirection == ApproachDirectionKind.Forward)
                {
                    if (currentTarget.Value > previousTarget.Value)
                    {
                        return false; // new target is greater than the last one and increasing so no overrun needed
                    }
                }
                else
                {
                    if (currentTarget.Value < previousTarget.Value)
                    {
                        return false; //  previous target was bigger than new one, and decreasing so no overrun needed
                    }
                }
            }
            return true;
        }

        private static bool IsDistance(string channelName)
        {
            // Reads the first three characters, so a name shorter than three throws. A name
            // matches when its first and third characters are equal ignoring case and its second
            // is T, as in "xTX".
            var stringOne = channelName.Substring(0, 1);
            var stringTwo = channelName.Substring(1, 1);
            var stringThree = channelName.Substring(2, 1);
            return string.Compare(stringOne, stringThree, StringComparison.OrdinalIgnoreCase) == 0 &&
                   string.Compare(stringTwo, "T", StringComparison.OrdinalIgnoreCase) == 0;
        }

        public string TestState
        {
            get
            {
                return m_testState;
            }

            protected set
            {
                // Each new state starts at zero trigger progress, and one snapshot is reported.
                m_testState = value;
                m_triggerProgress = 0;
                UpdateTestProgress();
            }
        }

        private void UpdateTestProgress()
        {
            // The snapshot carries all four values, so any single change reports the full current
            // picture.
            m_progress.Report(new TestProgress()
            {
                State = TestState,
                NextTargetIndex = NextTargetIndex,
                PercentComplete = PercentComplete,
                TriggerProgress = TriggerProgress
            });
        }

        [SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        public int NextTargetIndex
        {
            get
            {
                return m_nextTargetIndex;
            }

            protected set
            {
                m_nextTargetIndex = value;
                UpdateTestProgress();
            }
        }

        public double PercentComplete
        {
            get
            {
                return m_percentComplete;
            }

            set
            {
                m_percentComplete = value;
                UpdateTestProgress();
            }
        }

        public bool IsTriggering
        {
            get
            {
                return m_isTriggering;
            }

            protected set
            {
                m_isTriggering = value;
                // Setting true also switches the state to triggering, which reports once, and the
                // setter then reports again. Setting false leaves the state unchanged.
                if (value)
                {
                    TestState = "TestStates_Triggering";
                }
                UpdateTestProgress();
            }
        }

        public double TriggerProgress
        {
            get
            {
                return m_triggerProgress;
            }

            private set
            {
                m_triggerProgress = value;
                UpdateTestProgress();
            }
        }

        /// <summary>
        /// Receives trigger progress from the laser, since derived runners pass the runner itself
        /// as the progress argument. A non-zero value marks the run as triggering, which resets
        /// trigger progress, and then the value is stored. So a report of 0.5 yields three
        /// snapshots, and the last one carries 0.5.
        /// </summary>
        public void Report(double value)
        {
            if (value != 0)
            {
                IsTriggering = true;
            }

            TriggerProgress = value;
        }
    }
}
