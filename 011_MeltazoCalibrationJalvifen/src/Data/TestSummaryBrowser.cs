/*
 * Splits stored test summaries into two sets through the injected repository, keyed on
 * MeasurementMode.MultiAxis. Both methods are virtual, so a subclass can swap which set each one
 * returns.
 */
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Threading.Tasks;
using Meltazo.Calibration.Jalvifen.Models;

namespace Meltazo.Calibration.Jalvifen.Data
{
    public class TestSummaryBrowser
    {
        /// <summary>
        /// Subclasses cannot see this field because it is private.
        /// </summary>
        private ITestDocumentRepository m_repository;

        public TestSummaryBrowser(ITestDocumentRepository repository)
        {
            Guard.ArgumentNotNull(repository, nameof(repository));

            m_repository = repository;
        }

        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures")]
        public virtual Task<IEnumerable<TestSummary>> Browse()
        {
            // Returns every summary whose measurement mode is not MultiAxis. The repository's task
            // is passed straight through without awaiting it here.
            return m_repository.BrowseTestSummariesWithoutMeasurementMode(MeasurementMode.MultiAxis);
        }

        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures")]
        public virtual Task<IEnumerable<TestSummary>> BrowseOther()
        {
            // Returns only the MultiAxis summaries, the reverse of Browse.
            return m_repository.BrowseTestSummariesWithMeasurementMode(MeasurementMode.MultiAxis);
        }
    }
}
