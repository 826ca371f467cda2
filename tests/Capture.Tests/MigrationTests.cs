/*
 * Runs the two Mongo migrations in order on a freshly started server and checks the documents they
 * rewrite. One machine and one test document are inserted as raw BSON with the auto-detect axis
 * placeholder. The first migration stamps a string version. The second replaces it with an
 * integer, drops the placeholder axis from the machine and gives the test a named axis.
 */
using System;
using System.Linq;
using System.Threading.Tasks;
using Meltazo.Calibration.Jalvifen.Data;
using Meltazo.Calibration.Jalvifen.Properties;
using MongoDB.Bson;
using MongoDB.Driver;
using MongoMigrate.MongoMigrations;
using Xunit;

namespace Capture.Tests
{
    // Job 6: the versioned Mongo migrations of the MongoMigrate console on the Mongo replacement.
    [Collection("Settings.Default")]
    public class MigrationTests
    {
        [Fact]
        public async Task MigrationsVersionDocumentsAndResolveAutoDetectedAxes()
        {
            // Settings.Default is shared, which is why this class belongs to a collection whose
            // tests run one at a time.
            Settings.Default.MongoConnectionString = RepositoryTests.StartServer();
            // The console builds its repository first, which sets the driver up (Guid ids).
            new MongoRepository(Settings.Default.MongoConnectionString, Settings.Default.MongoRepositoryName);
            var db = new MongoClient(Settings.Default.MongoConnectionString).GetDatabase(Settings.Default.MongoRepositoryName);
            var machines = db.GetCollection<BsonDocument>("Machines");
            var tests = db.GetCollection<BsonDocument>("TestDocuments");
            // Ids are stored as binary Guids in the standard representation.
            var machineId = new BsonBinaryData(Guid.NewGuid(), GuidRepresentation.Standard);
            var testId = new BsonBinaryData(Guid.NewGuid(), GuidRepresentation.Standard);
            await machines.InsertOneAsync(new BsonDocument { { "_id", machineId }, { "Axes", new BsonArray { new BsonDocument("AxisName", "AxisNames_AutoDetect"), new BsonDocument("AxisName", "Y") } } });
            await tests.InsertOneAsync(new BsonDocument
            {
                { "_id", testId },
                { "TestMethod", new BsonDocument("AxisDefinition", new BsonDocument("AxisName", "AxisNames_AutoDetect")) },
                { "ChannelInformation", new BsonArray { new BsonDocument("ChannelName", "ZTZ") } }
            });

            await new MigrateTo20160816().Up();
            Assert.Equal("20160816", (await machines.Find(new BsonDocument()).FirstAsync())["Version"].AsString);
            await new MigrateFrom20160816To20160906().Up();

            var machine = await machines.Find(new BsonDocument()).FirstAsync();
            Assert.Equal(20160906, machine["Version"].AsInt32);
            Assert.Equal("Y", machine["Axes"].AsBsonArray.Single()["AxisName"].AsString);
            var test = await tests.Find(new BsonDocument()).FirstAsync();
            Assert.Equal(20160906, test["Version"].AsInt32);
            // The placeholder becomes Z, which matches the only channel, ZTZ. The flag records
            // that the axis was auto-detected.
            Assert.Equal("Z", test["TestMethod"]["AxisDefinition"]["AxisName"].AsString);
            Assert.True(test["TestMethod"]["AutoDetectAxis"].AsBoolean);
        }
    }
}
