/*
 * Saves a captured single-run test through the Mongo repository, then browses its summary and
 * loads it back, comparing the title, start date, sequence kind and error values. StartServer is
 * shared with the migration tests.
 */
using System;
using System.Linq;
using System.Threading.Tasks;
using Meltazo.Calibration.Jalvifen.Data;
using Meltazo.Calibration.Jalvifen.Models;
using Meltazo.Calibration.Jalvifen.Services;
using Microsoft.Practices.Prism.PubSubEvents;
using MongoServer;
using Xunit;

namespace Capture.Tests
{
    // Job 2: a captured test saved to the Mongo replacement (errors in GridFS), browsed and loaded again.
    [Collection("Settings.Default")]
    public class RepositoryTests
    {
        /// <summary>
        /// Port 0 lets the operating system choose a free port, which is read back into the
        /// connection string.
        /// </summary>
        internal static string StartServer()
        {
            var server = new WireServer(new Store());
            server.Start(0);
            return "mongodb://127.0.0.1:" + server.Port;
        }

        [Fact]
        public async Task SavedTestIsBrowsedAndLoadedWithItsErrors()
        {
            var repository = new MongoRepository(StartServer(), "CARTO");
            var service = new TestDocumentService(new SoftwareInformationService(), new EventAggregator());
            service.TestMethod.NumberOfRuns = 1;
            // Three targets from 0 to 0.2 in steps of 0.1.
            service.ModifyTargets(0, 0.2, 0.1, 3);
            service.TestInfo.TestTitle = "X axis";
            service.CreateTestDocument();
            var document = service.Current;
            document.StartDate = new DateTime(2026, 1, 2, 3, 4, 5);
            foreach (var target in document.TestMethod.TargetSequence)
            {
                // Each error is its target times 1e-6, giving 0, 0.1e-6 and 0.2e-6 to compare
                // after loading.
                document.Errors.Add(new Error { Target = target, Value = target.Value * 1e-6, Status = "OK" });
            }

            var id = await repository.SaveTestAsync(document, new[] { new ChannelInformation { ChannelName = "XTX", Unit = "metres" } });

            var summary = (await repository.BrowseTestSummariesAsync()).Single();
            Assert.Equal(id, summary.Id);
            Assert.Equal("Linear", summary.TargetSequenceKind);
            Assert.Equal(document.StartDate, summary.StartDate);

            var loaded = await repository.LoadTestDocumentAsync(id);
            Assert.Equal("X axis", loaded.TestInfo.TestTitle);
            // Rounding to 12 decimals lets the computed products compare equal to the literals.
            Assert.Equal(new[] { 0.0, 0.1e-6, 0.2e-6 }, loaded.Errors.Select(e => Math.Round(e.Value, 12)));
            Assert.Equal(3, loaded.TestMethod.Targets.Count);
        }
    }
}
