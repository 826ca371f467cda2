using System;
using System.Threading;
using System.Threading.Tasks;

namespace Meltazo.Calibration.Jalvifen.Models.TestRunner
{
    /// <summary>
    /// Defines a class capable of executing test documents.
    /// </summary>
    public interface ITestRunner : IProgress<double>
    {
        /// <summary>
        /// Event raised when the ITestRunnerRunner class completes calibration.
        /// </summary>
        event EventHandler<CalibrationEventArgs> CalibrationComplete;

        /// <summary>
        /// Event raised when the ITestRunnerRunner class completes detecting the sign convention.
        /// </summary>
        event EventHandler<EventArgs> SignDetectionComplete;

        /// <summary>
        /// Event raised when the ITestRunnerRunner class captures an error.
        /// </summary>
        event EventHandler<ErrorCapturedEventArgs> ErrorCaptured;

        /// <summary>
        /// Gets a value indicating whether the ITestRunnerRunner class is currently
        /// triggering.
        /// </summary>
        /// <value><c>true</c> if this instance is triggering; otherwise, <c>false</c>.</value>
        bool IsTriggering { get; }

        /// <summary>
        /// Gets the index of the next target.
        /// </summary>
        /// <value>The index of the next target.</value>
        int NextTargetIndex { get; }

        /// <summary>
        /// Gets or sets the percent complete.
        /// </summary>
        /// <value>The percent complete.</value>
        double PercentComplete { get; set; }

        /// <summary>
        /// Provides a mechanism to initiate test execution. The test progress may
        /// be monitored through the progress. However, individual
        /// triggered values are not delivered. Tests progress may
        /// be halted by setting the cancellation token.
        /// </summary>
        /// <param name="testDocument">The test to run.</param>
        /// <param name="token">The cancellation token for the test.</param>
        /// <param name="progress">The reporter for provide progress updates.</param>
        /// <returns>An awaitable task.</returns>
        Task RunTest(TestDocument testDocument, CancellationToken token, IProgress<TestProgress> progress);

        /// <summary>
        /// Gets the test state.
        /// </summary>
        /// <value>The test state.</value>
        string TestState { get; }

        /// <summary>
        /// Gets the percentage progress between current and final trigger targets. If the
        /// device does not support individual progress, CompletionStatus will
        /// be returned instead.
        /// </summary>
        double TriggerProgress { get; }
    }
}
