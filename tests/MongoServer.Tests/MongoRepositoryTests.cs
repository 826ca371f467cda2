/*
 * Starts an in-process wire-protocol server on port 27016 backed by a Store, points a
 * MongoRepository at it, and takes one test document through import, lookup, search, tagging,
 * delete and restore, rename, export and re-import. MakeTest builds the document. It is serialized
 * to JSON with reference preservation and packed into a .mcarto file by MetadataGenerator before
 * the repository reads it. The assertions depend on their order: tags are added before the delete
 * so the delete can be seen to hide them, and the export is written before the database is dropped
 * so the re-import starts from empty. The server is stopped in finally, so it also stops when an
 * assertion fails.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Text;
using Meltazo.Calibration.UnitService;
using Meltazo.Calibration.UnitService.UnitService;
using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.LorveVik.Data;
using Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0;
using Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models;
using MongoDB.Driver;
using Newtonsoft.Json;
using Xunit;

namespace MongoServer.Tests
{
    public class MongoRepositoryTests
    {
        /// <summary>
        /// Fixed id shared by MakeTest and every lookup, so the same document can be found after
        /// the first import and again after the export and re-import.
        /// </summary>
        private static readonly Guid TestId = new Guid("6f1d2a9e-2b7c-4c55-9d1e-0a3b5c7d9e11");

        /// <summary>A one-run linear test of three targets on channel XTX, as the capture program stores it.</summary>
        private static TestDocument MakeTest()
        {
            // One channel object is reused by the document and by every Error. With
            // PreserveReferencesHandling.Objects the JSON writes it once and refers back to it.
            var channel = new ChannelInformation { Id = new Guid("0c4f3a51-8a92-4a5e-b7d6-1e2f3a4b5c6d"), ChannelName = "XTX", Unit = "metres" };
            var doc = new TestDocument
            {
                Id = TestId,
                StartDate = new DateTime(2016, 9, 6, 14, 30, 0),
                TestInfo = new TestInfo { TestTitle = "Axis X", Operator = "Ann", TestNotes = "after service" },
                TestMethod = new TestMethod(new[] { 0.0, 0.1, 0.2 }, 0.0001)
                {
                    // One run matches the RunIndex of 0 on every error and the single run the test
                    // expects to read back.
                    AxisDefinition = new AxisDefinition { AxisName = "X" }, NumberOfRuns = 1, TargetSequenceKind = "Linear"
                },
                SoftwareRecord = new SoftwareRecord { Name = "Capture", Version = "1.0" },
                MachineDefinition = new MachineDefinition { Id = new Guid("5b6c7d8e-9f00-4a1b-8c2d-3e4f5a6b7c8d"), MachineName = "Mill 1", SerialNumber = "M-42" },
                ChannelInformation = new List<ChannelInformation> { channel }
            };
            // Adds one error per target 0.0, 0.1 and 0.2. For t = 2 the value is 3e-6, the
            // timestamp is StartDate plus 2 s and the target value is 0.2, which gives the 1e-6,
            // 2e-6, 3e-6 sequence asserted later.
            for (var t = 0; t < 3; t++)
            {
                doc.Errors.Add(new Error
                {
                    ChannelInformation = channel, Value = (t + 1) * 1e-6, Timestamp = doc.StartDate.AddSeconds(t),
                    Target = new Target { RunIndex = 0, TargetIndex = t, Order = t, Value = t * 0.1 }
                });
            }
            return doc;
        }

        [Fact]
        public void MongoRepositoryStoresSearchesTagsDeletesRestoresAndExportsTests()
        {
            // The unit service created below reads its catalog from the working folder, so the
            // working folder is set to the test output folder first.
            Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory);
            // Port 27016 is also the one the MongoClient uses further down to drop the database.
            var server = new WireServer(new Store());
            server.Start(27016);
            try
            {
                var config = new DatabaseConfigurationService { Current = new TestRepositoryConfig { NetworkAddress = "" } };
                var repo = new MongoRepository(new XmlUnitService(new CurrentLocaleSettings()), new LocalisedResourceService(), config);
                // A random temp folder keeps this run's .mcarto and export files apart from other
                // runs.
                var folder = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
                Directory.CreateDirectory(folder);
                var file = Path.Combine(folder, "Axis X.mcarto");
                // Objects mode gives each object an $id and replaces repeated references with
                // $ref.
                var json = JsonConvert.SerializeObject(MakeTest(), new JsonSerializerSettings { PreserveReferencesHandling = PreserveReferencesHandling.Objects });
                new MetadataGenerator().Transform(Encoding.UTF8.GetBytes(json), file);

                // Import results are keyed by "Axis X", which is both the title and the file's
                // base name. A second import of the same file reports ALREADY_EXISTS, and the
                // single header asserted next shows that nothing was added.
                Assert.Equal("SUCCESS", repo.ImportSetOfTests(new[] { file })["Axis X"]);
                Assert.Equal("ALREADY_EXISTS", repo.ImportSetOfTests(new[] { file })["Axis X"]);

                var header = Assert.Single(repo.GetAllHeadersAsync().Result);
                // Packing the four header fields into arrays compares them in one assertion, so a
                // failure shows all four at once.
                Assert.Equal(new object[] { TestId, "Mill 1", "M-42", "X" }, new object[] { header.Id, header.MachineName, header.MachineSerial, header.AxisUnderTest });

                // the errors come back from GridFS into the run
                var test = repo.GetTestAsync(TestId).Result;
                var run = Assert.Single(test.TestDoc.Result.Runs);
                Assert.Equal(new[] { 1e-6, 2e-6, 3e-6 }, run.ChannelMeasurements["ATA"].Select(r => r.Value.ValueOf.Quantity));
                // An unknown id gives a null test rather than an exception.
                Assert.Null(repo.GetTestAsync(Guid.NewGuid()).Result);

                // "mill 1" in lower case still finds "Mill 1".
                Assert.Single(repo.QuickSearch("mill 1").Result);
                Assert.Empty(repo.QuickSearch("lathe").Result);
                Assert.Single(repo.SearchAsync(new SearchQuery { MachineSerial = "M-42" }).Result);
                Assert.Empty(repo.SearchAsync(new SearchQuery { Operator = "Bob" }).Result);

                // Adding "spindle" after "Spindle" returns false. The stored tag is then read back
                // as "spindle", so tags are compared and kept without regard to case.
                Assert.True(repo.AddTag(TestId, "Spindle"));
                Assert.False(repo.AddTag(TestId, "spindle"));
                Assert.Contains("spindle", repo.GetTagsForTest(TestId));
                // After Delete the test's tag is missing from the all-tags list. Restore succeeds
                // once and returns false the second time, and the tag comes back.
                Assert.True(repo.Delete(TestId));
                Assert.DoesNotContain("spindle", repo.GetAllTagsAsync().Result);
                Assert.True(repo.Restore(TestId));
                Assert.False(repo.Restore(TestId));
                Assert.Contains("spindle", repo.GetAllTagsAsync().Result);
                // Removal also ignores case: "SPINDLE" removes "spindle".
                Assert.True(repo.RemoveTag(TestId, "SPINDLE"));
                Assert.DoesNotContain("spindle", repo.GetTagsForTest(TestId));

                // Renames the object fetched earlier. Update writes it back, and the header list
                // shows the new name.
                test.TestDoc.Name = "Axis X after service";
                Assert.True(repo.Update(TestId, test));
                Assert.Equal("Axis X after service", repo.GetAllHeadersAsync().Result.Single().Name);

                // a .carto export read back into an empty database
                Assert.Equal("SUCCESS", repo.ExportSetOfTests(new Dictionary<Guid, string> { { TestId, "Axis X" } }, folder)["Axis X"]);
                // Dropping the CARTO database through a separate driver client empties the store,
                // so the import that follows cannot be satisfied by the old copy.
                new MongoClient("mongodb://127.0.0.1:27016").DropDatabase("CARTO");
                Assert.Empty(repo.GetAllHeadersAsync().Result);
                // The export wrote ExportedTests.carto into the same folder.
                Assert.Equal("SUCCESS", repo.ImportSetOfTests(new[] { Path.Combine(folder, "ExportedTests.carto") })["Axis X"]);
                // All three errors survive the export and re-import.
                Assert.Equal(3, repo.GetTestAsync(TestId).Result.TestDoc.Result.Runs.Single().ChannelMeasurements["ATA"].Count);
            }
            finally
            {
                server.Stop();
            }
        }
    }
}
