/*
 * Exception-handling block handler that reports each exception it receives to the analytics
 * monitor and returns it unchanged.
 */
using System;
using EQATEC.Analytics.Monitor;
using Microsoft.Practices.EnterpriseLibrary.ExceptionHandling;
using Meltazo.Calibration;

namespace Jalvifen.Analytics
{
    public class MonitorExceptionHandler : IExceptionHandler
    {
        private IAnalyticsMonitor m_monitor;
        public MonitorExceptionHandler(IAnalyticsMonitor monitor)
        {
            Guard.ArgumentNotNull(monitor, "monitor");

            m_monitor = monitor;
        }
        
#pragma warning disable 1574
        #region IExceptionHandler Members
#pragma warning restore 1574

        public Exception HandleException(Exception exception, Guid handlingInstanceId)
        {
            // Returning the same instance means the handler neither wraps nor replaces the
            // exception; what happens next is left to the policy's post-handling action.
            m_monitor.TrackException(exception);
            return exception;
        }

        #endregion
    }
}
