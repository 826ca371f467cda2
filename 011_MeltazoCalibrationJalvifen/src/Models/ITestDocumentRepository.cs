using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Threading.Tasks;

namespace Meltazo.Calibration.Jalvifen.Models
{
    /// <summary>
    /// Defines an interface for a repository suitable for storing test documents.
    /// </summary>
    public interface ITestDocumentRepository
    {
        /// <summary>
        /// Saves a test to the database.
        /// </summary>
        /// <param name="document">The test to save.</param>
        /// <param name="channels">The channels to store with the test.</param>
        void SaveTest(TestDocument document, IEnumerable<ChannelInformation> channels);

        /// <summary>
        /// Saves a test to the database asynchronously.
        /// </summary>
        /// <param name="document">The test to save.</param>
        /// <param name="channels">The channels to store with the test.</param>
        /// <returns>A task that contains the test id.</returns>
        Task<Guid> SaveTestAsync(TestDocument document, IEnumerable<ChannelInformation> channels);

        /// <summary>
        /// Returns a list of the test summaries for all available tests.
        /// </summary>
        /// <returns>The test summaries.</returns>
        Task<IEnumerable<TestSummary>> BrowseTestSummariesAsync();

        /// <summary>
        /// Returns a list of the test summaries for all angular or linear test methods.
        /// </summary>
        /// <returns>The test summaries.</returns>
        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures")]
        Task<IEnumerable<TestSummary>> BrowseAngularOrLinearTestSummaries();

        /// <summary>
        /// Returns a list of the test summaries for tests which match a test method MeasurementMode.
        /// </summary>
        /// <param name="mode">The MeasurementMode to filter against.</param>
        /// <returns>The test summaries.</returns>
        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures")]
        Task<IEnumerable<TestSummary>> BrowseTestSummariesWithMeasurementMode(MeasurementMode mode);

        /// <summary>
        /// Returns a list of the test summaries for tests which don't match a test method MeasurementMode.
        /// </summary>
        /// <param name="mode">The MeasurementMode to filter against.</param>
        /// <returns>The test summaries.</returns>
        [SuppressMessage("Microsoft.Design", "CA1006:DoNotNestGenericTypesInMemberSignatures")]
        Task<IEnumerable<TestSummary>> BrowseTestSummariesWithoutMeasurementMode(MeasurementMode mode);

        /// <summary>
        /// Loads a complete test document.
        /// </summary>
        /// <param name="testDocumentId">The unique id to retrieve.</param>
        /// <returns>The test document.</returns>
        Task<TestDocument> LoadTestDocumentAsync(Guid testDocumentId);
    }
}
