/*
 * Checks that initializing the analytics module against a Unity container makes the resolved test
 * runner factory report a cancelled run to the monitor, and makes handled exceptions reach the
 * monitor too. Recorder serves as both monitor factory and monitor, so every tracked call lands in
 * one ordered list. CancelledRunner serves as both runner factory and runner, and it records
 * nothing itself. So the entries the test expects must come from whatever factory the container
 * hands out after ModuleInit runs. The test then raises an exception through the static exception
 * policy and expects it as the last recorded entry.
 */
using System;
using System.Collections.Generic;
using System.Threading;
using System.Threading.Tasks;
using EQATEC.Analytics.Monitor;
using Jalvifen.Analytics;
using Meltazo.Calibration.Jalvifen.Models;
using Meltazo.Calibration.Jalvifen.Models.TestRunner;
using Meltazo.Calibration.Jalvifen.Services;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Unity;
using Xunit;

namespace CaptureParts.Tests
{
    // The analytics module as the capture program's module catalog starts it: it wraps the registered
    // test runner factory and the exception manager, and reports to the monitor.
    public class AnalyticsTests
    {
        /// <summary>
        /// CreateMonitor ignores its settings and returns this same instance, so every event from
        /// the module goes into Tracked in call order. Each entry is a prefix word followed by the
        /// feature name or exception message.
        /// </summary>
        private sealed class Recorder : IAnalyticsMonitorFactory, IAnalyticsMonitor
        {
            public readonly List<string> Tracked = new List<string>();
            public IAnalyticsMonitor CreateMonitor(IAnalyticsMonitorSettings settings) { return this; }
            public void Start() { Tracked.Add("Start"); }
            public void TrackException(Exception exception) { Tracked.Add("Exception " + exception.Message); }
            public void TrackFeature(string featureName) { Tracked.Add("Feature " + featureName); }
            public void TrackFeatureStart(string featureName) { Tracked.Add("FeatureStart " + featureName); }
            public void TrackFeatureStop(string featureName) { Tracked.Add("FeatureStop " + featureName); }
            public void TrackFeatureCancel(string featureName) { Tracked.Add("FeatureCancel " + featureName); }
            public void TrackFeatureValue(string featureName, long trackedValue) { Tracked.Add("FeatureValue " + featureName + " " + trackedValue); }
        }

        // A runner whose run the user cancels.
        private sealed class CancelledRunner : ITestRunnerFactory, ITestRunner
        {
            public event EventHandler<CalibrationEventArgs> CalibrationComplete;
            public event EventHandler<EventArgs> SignDetectionComplete;
            public event EventHandler<ErrorCapturedEventArgs> ErrorCaptured;
            public bool IsTriggering => false;
            public int NextTargetIndex => 0;
            public double PercentComplete { get; set; }
            public string TestState => string.Empty;
            public double TriggerProgress => 0;
            public ITestRunner Create(string triggerMode) { return this; }
            /// <summary>
            /// The exception is thrown synchronously instead of being returned as a faulted task.
            /// The test expects the cancel and the abort to be recorded, and still expects this
            /// exception to reach the caller.
            /// </summary>
            public Task RunTest(TestDocument testDocument, CancellationToken token, IProgress<TestProgress> progress) { throw new OperationCanceledException(); }
            public void Report(double value) { }
        }

        [Fact]
        public async Task ModuleTracksACancelledRunAndHandledExceptions()
        {
            var container = new UnityContainer();
            var recorder = new Recorder();
            container.RegisterInstance<IAnalyticsMonitorFactory>(recorder);
            container.RegisterInstance<ITestRunnerFactory>(new CancelledRunner());
            // This manager has an empty policy list, so the "Monitor Policy" used at the end of
            // the test cannot come from here. It must be set up by the module's initialization.
            container.RegisterInstance(new ExceptionManager(new List<ExceptionPolicyDefinition>()));
            new ModuleInit(container).Initialize();

            // A fresh document supplies the target sequence, and its count is what the
            // NumberOfTargets value is compared with.
            var documents = new TestDocumentService(new SoftwareInformationService(), new EventAggregator());
            documents.CreateTestDocument();
            var runner = container.Resolve<ITestRunnerFactory>().Create("TimeBased");
            await Assert.ThrowsAsync<OperationCanceledException>(() => runner.RunTest(documents.Current, CancellationToken.None, null));
            // Expected order: monitor start, feature start and target count before the run, then
            // the cancel and the abort after the exception.
            Assert.Equal(new[] { "Start", "FeatureStart RunTest", "FeatureValue RunTest.NumberOfTargets " + documents.Current.TestMethod.TargetSequence.Count, "FeatureCancel RunTest", "Feature RunTest.Abort" }, recorder.Tracked);

            // This call goes through the static ExceptionPolicy entry point, not the registered
            // manager. The expected last entry shows that the module's policy passes the exception
            // to TrackException.
            ExceptionPolicy.HandleException(new InvalidOperationException("lost"), "Monitor Policy");
            Assert.Equal("Exception lost", recorder.Tracked[recorder.Tracked.Count - 1]);
        }
    }
}
