/*
 * Default monitor factory that hands the settings straight to the EQATEC library's static
 * AnalyticsMonitorFactory.
 */
using EQATEC.Analytics.Monitor;

namespace Jalvifen.Analytics
{
    public class MeltazoAnalyticsMonitorFactory : IAnalyticsMonitorFactory
    {
        public IAnalyticsMonitor CreateMonitor(IAnalyticsMonitorSettings settings)
        {
            return AnalyticsMonitorFactory.CreateMonitor(settings);
        }
    }
}
