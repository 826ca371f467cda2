/*
 * First migration step: stamps Version 20160816 onto every Machines and TestDocuments document
 * that has no Version field. Documents that already carry a Version are left alone, so running it
 * again changes nothing.
 */
namespace MongoMigrate.MongoMigrations
{
    using System.Threading.Tasks;

    using MongoDB.Bson;
    using MongoDB.Driver;

    using Meltazo.Calibration.Jalvifen.Properties;

    public class MigrateTo20160816 : IMongoMigrate
    {
        public int Version
        {
            get
            {
                return 20160816;
            }
        }

        public async Task Up()
        {
            System.Diagnostics.Trace.WriteLine("Running migration: " + this.Version);

            // Setup the database and collections.
            IMongoDatabase db = new MongoClient(Settings.Default.MongoConnectionString).GetDatabase(Settings.Default.MongoRepositoryName);
            IMongoCollection<BsonDocument> testDocCollection = db.GetCollection<BsonDocument>("TestDocuments");

            await db.GetCollection<BsonDocument>("Machines").UpdateManyAsync(
                Builders<BsonDocument>.Filter.Not(Builders<BsonDocument>.Filter.Exists("Version", true)),
                Builders<BsonDocument>.Update.Set("Version", this.Version.ToString()));

            await testDocCollection.UpdateManyAsync(
                Builders<BsonDocument>.Filter.Not(Builders<BsonDocument>.Filter.Exists("Version", true)),
                Builders<BsonDocument>.Update.Set("Version", this.Version.ToString()));
        }
    }
}
