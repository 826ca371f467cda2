/*
 * Abstracts creation of an analytics monitor from its settings object.
 */
using EQATEC.Analytics.Monitor;

namespace Jalvifen.Analytics
{
    public interface IAnalyticsMonitorFactory
    {
        IAnalyticsMonitor CreateMonitor(IAnalyticsMonitorSettings settings);
    }
}
