/*
 * Wraps an existing test-runner factory so that every runner it creates is decorated with
 * analytics tracking, all sharing one monitor.
 */
using EQATEC.Analytics.Monitor;
using Meltazo.Calibration;
using Meltazo.Calibration.Jalvifen.Models.TestRunner;

namespace Jalvifen.Analytics
{
    public class MonitorTestRunnerFactory : ITestRunnerFactory
    {
        private ITestRunnerFactory m_existing;
        private IAnalyticsMonitor m_monitor;

        public MonitorTestRunnerFactory(ITestRunnerFactory existing, IAnalyticsMonitor monitor)
        {
            Guard.ArgumentNotNull(existing, "existing");
            Guard.ArgumentNotNull(monitor, "monitor");

            m_existing = existing;
            m_monitor = monitor;
        }

#pragma warning disable 1574
        #region ITestRunnerFactory Members
#pragma warning restore 1574
        
        public ITestRunner Create(string triggerMode)
        {
            // The trigger mode goes to the wrapped factory unchanged, and a new wrapper is built
            // on each call.
            return new MonitorTestRunner(m_existing.Create(triggerMode), m_monitor);
        }

        #endregion
    }
}
