/*
 * Narrows test-summary browsing to two repository queries. Browse returns the angular or linear
 * summaries, and BrowseOther returns those whose measurement mode is MultiAxis.
 */
using Meltazo.Calibration.Jalvifen.Models;
using System.Collections.Generic;
using System.Threading.Tasks;

namespace Meltazo.Calibration.Jalvifen.Data
{
    public class LiteTestSummaryBrowser : TestSummaryBrowser
    {
        /// <summary>
        /// Own reference to the same repository the base receives, used by both overrides.
        /// </summary>
        private ITestDocumentRepository m_repository;

        public LiteTestSummaryBrowser(ITestDocumentRepository repository)
            : base(repository)
        {
            Guard.ArgumentNotNull(repository, "repository");
            m_repository = repository;
        }

        public override Task<IEnumerable<TestSummary>> Browse()
        {
            return m_repository.BrowseAngularOrLinearTestSummaries();
        }

        public override Task<IEnumerable<TestSummary>> BrowseOther()
        {
            return m_repository.BrowseTestSummariesWithMeasurementMode(MeasurementMode.MultiAxis);
        }
    }
}
