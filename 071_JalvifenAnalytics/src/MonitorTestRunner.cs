/*
 * Decorates a test runner so that each RunTest call is reported to the analytics monitor, while
 * every event, property and Report call is forwarded unchanged to the wrapped runner. RunTest
 * brackets the wrapped run with a timed feature that is stopped on success and cancelled on any
 * exception, and records which way the run ended. Feature names get a device prefix chosen from
 * the wrapped runner's concrete type.
 */
using System;
using EQATEC.Analytics.Monitor;
using System.Linq;
using System.Threading;
using System.Threading.Tasks;
using Meltazo.Calibration;
using Meltazo.Calibration.Jalvifen.Models.TestRunner;
using Meltazo.Calibration.Jalvifen.Models;

namespace Jalvifen.Analytics
{
    public class MonitorTestRunner : ITestRunner, IProgress<double>
    {
        private ITestRunner m_existing;
        private IAnalyticsMonitor m_monitor;

        public MonitorTestRunner(ITestRunner existing, IAnalyticsMonitor monitor)
        {
            Guard.ArgumentNotNull(existing, "existing");
            Guard.ArgumentNotNull(monitor, "monitor");

            m_existing = existing;
            m_monitor = monitor;
        }

#pragma warning disable 1574
        #region ITestRunner Members
#pragma warning restore 1574
        
        public event EventHandler<CalibrationEventArgs> CalibrationComplete
        {
            add
            {
                m_existing.CalibrationComplete += value;
            }
            remove
            {
                m_existing.CalibrationComplete -= value;
            }
        }

        public event EventHandler<EventArgs> SignDetectionComplete
        {
            add
            {
                m_existing.SignDetectionComplete += value;
            }
            remove
            {
                m_existing.SignDetectionComplete -= value;
            }
        }

        public event EventHandler<ErrorCapturedEventArgs> ErrorCaptured
        {
            add
            {
                m_existing.ErrorCaptured += value;
            }
            remove
            {
                m_existing.ErrorCaptured -= value;
            }
        }

        public bool IsTriggering
        {
            get
            {
                return m_existing.IsTriggering;
            }
        }

        public int NextTargetIndex
        {
            get
            {
                return m_existing.NextTargetIndex;
            }
        }

        public double PercentComplete
        {
            get
            {
                return m_existing.PercentComplete;
            }
            set
            {
                m_existing.PercentComplete = value;
            }
        }

        public async Task RunTest(TestDocument testDocument, CancellationToken token, IProgress<TestProgress> progress)
        {
            m_monitor.TrackFeatureStart(FormatTrackingString(FeatureNames.RunTest));
            try
            {
                // Count enumerates the target sequence; if this or the tracking call throws, the
                // general catch below still cancels the started feature.
                m_monitor.TrackFeatureValue(FormatTrackingString(FeatureNames.RunTestNumberOfTargets), testDocument.TestMethod.TargetSequence.Count());
                await m_existing.RunTest(testDocument, token, progress);
                // Stop is reached only when the wrapped run finishes without throwing; for an XM60
                // runner this records "XM60.RunTest" as stopped, then "XM60.RunTest.Complete".
                m_monitor.TrackFeatureStop(FormatTrackingString(FeatureNames.RunTest));
                m_monitor.TrackFeature(FormatTrackingString(FeatureNames.RunTestComplete));
            }
            catch (OperationCanceledException)
            {
                // Cancellation cancels the timed feature, counts an abort and rethrows, so callers
                // still see the original exception.
                m_monitor.TrackFeatureCancel(FormatTrackingString(FeatureNames.RunTest));
                m_monitor.TrackFeature(FormatTrackingString(FeatureNames.RunTestAbort));
                throw;
            }
            catch (TestFailedException)
            {
                // A failed test is counted separately from an abort; the bare rethrow keeps the
                // original stack trace.
                m_monitor.TrackFeatureCancel(FormatTrackingString(FeatureNames.RunTest));
                m_monitor.TrackFeature(FormatTrackingString(FeatureNames.RunTestFailed));
                throw;
            }
            catch
            {
                // Any other exception only cancels the timed feature, with no outcome feature,
                // before being rethrown.
                m_monitor.TrackFeatureCancel(FormatTrackingString(FeatureNames.RunTest));
                throw;
            }
        }

        public string TestState
        {
            get
            {
                return m_existing.TestState;
            }
        }

        public double TriggerProgress
        {
            get
            {
                return m_existing.TriggerProgress;
            }
        }

        #endregion

#pragma warning disable 1574
        #region IProgress<double> Members
#pragma warning restore 1574

        /// <summary>
        /// The wrapped runner must also implement IProgress&lt;double&gt;; otherwise this cast
        /// throws InvalidCastException.
        /// </summary>
        public void Report(double value)
        {
            ((IProgress<double>)m_existing).Report(value);
        }

        #endregion

        private string FormatTrackingString(string trackingString)
        {
            // The is checks also match subclasses, and XL80 is tested first; any other runner type
            // leaves the name unprefixed, for example "RunTest.Abort".
            if (m_existing is XL80TestRunner)
            {
                return "XL80." + trackingString;
            }
            if (m_existing is XM60TestRunner)
            {
                return "XM60." + trackingString;
            }
            return trackingString;
        }
    }
}
