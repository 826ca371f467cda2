/*
 * Reverses the base browser's split, so Browse lists MultiAxis summaries and BrowseOther lists all
 * the rest.
 */
using System;
using System.Collections.Generic;
using System.Threading.Tasks;
using Meltazo.Calibration.Jalvifen.Models;

namespace Meltazo.Calibration.Jalvifen.Data
{
    public class XM60TestSummaryBrowser : TestSummaryBrowser
    {
        /// <summary>
        /// Keeps its own reference to the repository, because the base field is private.
        /// </summary>
        private ITestDocumentRepository m_repository;

        public XM60TestSummaryBrowser(ITestDocumentRepository repository) : base(repository)
        {
            Guard.ArgumentNotNull(repository, nameof(repository));

            m_repository = repository;
        }

        /// <summary>
        /// This swaps the base query and awaits the repository task before returning.
        /// </summary>
        public override async Task<IEnumerable<TestSummary>> Browse()
        {
            return
                await m_repository.BrowseTestSummariesWithMeasurementMode(MeasurementMode.MultiAxis);
        }

        public override async Task<IEnumerable<TestSummary>> BrowseOther()
        {
            return await m_repository.BrowseTestSummariesWithoutMeasurementMode(MeasurementMode.MultiAxis);
        }
    }
}
