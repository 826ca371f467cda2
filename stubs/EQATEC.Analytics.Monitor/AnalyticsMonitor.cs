// Stand-in for the EQATEC Analytics monitor (EQATEC.Analytics.Monitor): an analytics service is not rebuilt;
// this monitor sends nothing and writes the features and exceptions it tracks to the trace output.
using System;
using System.Diagnostics;

namespace EQATEC.Analytics.Monitor
{
    public interface IAnalyticsMonitorSettings
    {
        bool TestMode { get; set; }
    }

    public interface IAnalyticsMonitor
    {
        void Start();
        void TrackException(Exception exception);
        void TrackFeature(string featureName);
        void TrackFeatureStart(string featureName);
        void TrackFeatureStop(string featureName);
        void TrackFeatureCancel(string featureName);
        void TrackFeatureValue(string featureName, long trackedValue);
    }

    public static class AnalyticsMonitorFactory
    {
        public static IAnalyticsMonitorSettings CreateSettings(string productId)
        {
            return new Settings(productId);
        }

        public static IAnalyticsMonitor CreateMonitor(IAnalyticsMonitorSettings settings)
        {
            if (settings == null)
                throw new ArgumentNullException("settings");
            return new TraceMonitor(settings);
        }

        private class Settings : IAnalyticsMonitorSettings
        {
            public Settings(string productId)
            {
                ProductId = productId;
            }

            public string ProductId { get; private set; }
            public bool TestMode { get; set; }
        }

        private class TraceMonitor : IAnalyticsMonitor
        {
            private readonly IAnalyticsMonitorSettings m_settings;

            public TraceMonitor(IAnalyticsMonitorSettings settings)
            {
                m_settings = settings;
            }

            public void Start() { Write("Start", (m_settings as Settings)?.ProductId + (m_settings.TestMode ? " (test mode)" : string.Empty)); }
            public void TrackException(Exception exception) { Write("Exception", exception == null ? string.Empty : exception.GetType().FullName + ": " + exception.Message); }
            public void TrackFeature(string featureName) { Write("Feature", featureName); }
            public void TrackFeatureStart(string featureName) { Write("FeatureStart", featureName); }
            public void TrackFeatureStop(string featureName) { Write("FeatureStop", featureName); }
            public void TrackFeatureCancel(string featureName) { Write("FeatureCancel", featureName); }
            public void TrackFeatureValue(string featureName, long trackedValue) { Write("FeatureValue", featureName + " = " + trackedValue); }

            private static void Write(string kind, string text)
            {
                Trace.WriteLine("Analytics " + kind + ": " + text);
            }
        }
    }
}
