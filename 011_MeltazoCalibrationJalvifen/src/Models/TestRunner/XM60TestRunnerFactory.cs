/*
 * Builds XM60 runners. The trigger mode is ignored, so every call returns a new XM60TestRunner,
 * whatever the mode. All runners share the laser, progress view model, busy indicator, event
 * aggregator, test document service and delay that were checked for null and stored when the
 * factory was constructed.
 */
namespace Meltazo.Calibration.Jalvifen.Models.TestRunner
{
    using Jalvifen.Models.XM60;

    using Microsoft.Practices.Prism.PubSubEvents;
    using Services;
    using Views.XM60;

    /// <summary>
    /// Factory for XM60 test runners
    /// </summary>
    public class XM60TestRunnerFactory : ITestRunnerFactory
    {
        private readonly IXM60LaserSystem m_laser;
        private readonly IDisplaySignDetectionProgressViewModel m_progress;
        private readonly IShowBusy m_showBusy;
        private readonly IEventAggregator m_eventAggregator;
        private readonly ITestDocumentService m_testDocumentService;
        private readonly IDelay m_delay;

        public XM60TestRunnerFactory(IXM60LaserSystem laser, IDisplaySignDetectionProgressViewModel progress, IShowBusy showBusy, IEventAggregator eventAggregator, ITestDocumentService testDocumentService, IDelay delay)
        {
            Guard.ArgumentNotNull(laser);
            Guard.ArgumentNotNull(progress);
            Guard.ArgumentNotNull(showBusy);
            Guard.ArgumentNotNull(eventAggregator);
            Guard.ArgumentNotNull(testDocumentService);
            Guard.ArgumentNotNull(delay);

            m_testDocumentService = testDocumentService;
            m_laser = laser;
            m_progress = progress;
            m_showBusy = showBusy;
            m_eventAggregator = eventAggregator;
            m_delay = delay;
        }

        /// <inheritdoc/>
        public ITestRunner Create(string triggerMode)
        {
            return new XM60TestRunner(m_laser, m_progress, m_showBusy, m_eventAggregator, m_testDocumentService, m_delay);
        }
    }
}
