/*
 * Upgrades stored documents to version 20160906. Up first drops the TestSummaries collection and
 * turns string Version values in TestDocuments and Machines into integers. It then removes the
 * AxisNames_AutoDetect axis from older machines. For older test documents with that axis name, it
 * puts the first letter of the first channel name in its place and marks AutoDetectAxis true.
 * Every other test document without AutoDetectAxis gets false, and both collections end with
 * Version raised to 20160906.
 */
namespace MongoMigrate.MongoMigrations
{
    using System.Linq;
    using System.Threading.Tasks;

    using MongoDB.Bson;
    using MongoDB.Driver;

    using Meltazo.Calibration.Jalvifen.Properties;

    public class MigrateFrom20160816To20160906 : IMongoMigrate
    {
        /// <summary>
        /// Program runs migrations in ascending Version order, so this runs after the 20160816
        /// step.
        /// </summary>
        public int Version
        {
            get
            {
                return 20160906;
            }
        }

        public async Task Up()
        {
            System.Diagnostics.Trace.WriteLine("Running migration: " + this.Version);

            // Setup the database and collections.
            IMongoDatabase db = new MongoClient(Settings.Default.MongoConnectionString).GetDatabase(Settings.Default.MongoRepositoryName);

            // TestSummaries table isn't used (planned for implementation) - Contains duplicate table entries
            db.DropCollection("TestSummaries");

            IMongoCollection<BsonDocument> testDocCollection = db.GetCollection<BsonDocument>("TestDocuments");
            IMongoCollection<BsonDocument> machineCollection = db.GetCollection<BsonDocument>("Machines");

            // Must run before the Lt<int> filters below: MongoDB comparison filters match only
            // values of the same type bracket, so a string Version such as "20160816" would never
            // count as less than 20160906.
            await this.UpdateVersionFromStringToInt(testDocCollection);
            await this.UpdateVersionFromStringToInt(machineCollection);

            FilterDefinitionBuilder<BsonDocument> builder = Builders<BsonDocument>.Filter;
            FilterDefinition<BsonDocument> filter =
                builder.Lt<int>("Version", this.Version) & builder.AnyEq<string>("Axes.AxisName", "AxisNames_AutoDetect");

            using (IAsyncCursor<BsonDocument> cursor = await machineCollection.FindAsync(filter))
            {
                foreach (BsonDocument machine in cursor.ToList())
                {
                    BsonElement element = machine.GetElement("Axes");
                    BsonArray axes = element.Value.AsBsonArray;
                    // Only the first AxisNames_AutoDetect entry in each Axes array is removed; the
                    // AnyEq filter guarantees one exists, so First finds it, and the whole trimmed
                    // array is written back.
                    axes.Remove(axes.First(x => x.ToBsonDocument().GetElement("AxisName").Value.AsString == "AxisNames_AutoDetect"));
                    await machineCollection.UpdateOneAsync(
                        Builders<BsonDocument>.Filter.Eq("_id", machine.GetElement("_id").Value.AsGuid),
                        Builders<BsonDocument>.Update.Set("Axes", axes));
                }
            }

            // Raised only after the axis cleanup, since that cleanup selects machines by Version
            // below 20160906.
            await machineCollection.UpdateManyAsync(
                Builders<BsonDocument>.Filter.Lt<int>("Version", this.Version),
                Builders<BsonDocument>.Update.Set("Version", this.Version));

            FilterDefinition<BsonDocument> testDocFilter = builder.Lt<int>("Version", this.Version) & builder.Eq<string>("TestMethod.AxisDefinition.AxisName", "AxisNames_AutoDetect");

            using (IAsyncCursor<BsonDocument> cursor = await testDocCollection.FindAsync(testDocFilter))
            {
                foreach (BsonDocument testDoc in cursor.ToList())
                {
                    BsonElement element = testDoc.GetElement("ChannelInformation");
                    element = element.Value.AsBsonArray.First().AsBsonDocument.GetElement("ChannelName");
                    // Assumes at least one channel with a non-empty name; for a ChannelName of
                    // "X1" the new AxisName is "X".
                    string newValue = element.Value.AsString[0].ToString();
                    await testDocCollection.UpdateOneAsync(
                        Builders<BsonDocument>.Filter.Eq("_id", testDoc.GetElement("_id").Value.AsGuid),
                        Builders<BsonDocument>.Update.Set("TestMethod.AxisDefinition.AxisName", newValue).Set("TestMethod.AutoDetectAxis", true));
                }
            }

            // Runs after the loop, so it sets false only on test documents the loop did not mark
            // true, whatever their Version.
            await testDocCollection.UpdateManyAsync(
                Builders<BsonDocument>.Filter.Not(Builders<BsonDocument>.Filter.Exists("TestMethod.AutoDetectAxis", true)),
                Builders<BsonDocument>.Update.Set("TestMethod.AutoDetectAxis", false));

            await testDocCollection.UpdateManyAsync(
                Builders<BsonDocument>.Filter.Lt<int>("Version", this.Version),
                Builders<BsonDocument>.Update.Set("Version", this.Version));
        }

        /// <summary>
        /// Updates the version from a string to an integer in each document in the given collection.
        /// </summary>
        /// <param name="collection">The collection to update.</param>
        /// <returns>The awaitable task.</returns>
        private async Task UpdateVersionFromStringToInt(IMongoCollection<BsonDocument> collection)
        {
            using (IAsyncCursor<BsonDocument> docs = await collection.FindAsync(new BsonDocument()))
            {
                foreach (BsonDocument doc in docs.ToList())
                {
                    // Integer values are skipped, so documents already converted stay as they are;
                    // a numeric string such as "20160816" becomes 20160816.
                    if (doc.GetElement("Version").Value.IsString)
                    {
                        await collection.UpdateOneAsync(
                            Builders<BsonDocument>.Filter.Eq("_id", doc.GetElement("_id").Value.AsGuid),
                            Builders<BsonDocument>.Update.Set("Version",
                                int.Parse(doc.GetElement("Version").Value.AsString)));
                    }
                }
            }
        }
    }
}
