/*
 * Tests an in-process wire server over a Store through the MongoDB .NET driver. Each test calls
 * StartDatabase, which starts a new server on the port it reports after Start(0) and connects a
 * client to database "Test". The tests cover finds with sort, skip and limit, updates on dotted
 * paths, deletes and counts, grouping and projection, GridFS chunked upload and download, array
 * update operators, cursor batches, and the errors the driver raises.
 */
using System;
using System.Linq;
using MongoDB.Bson;
using MongoDB.Driver;
using MongoDB.Driver.GridFS;
using Xunit;

namespace MongoServer.Tests
{
    public class DriverTests
    {
        private static IMongoDatabase StartDatabase()
        {
            // Each call builds a new Store and server, so tests do not share data.
            var server = new WireServer(new Store());
            server.Start(0);
            return new MongoClient("mongodb://127.0.0.1:" + server.Port).GetDatabase("Test");
        }

        [Fact]
        public void CrudCountAndAggregateThroughTheDriver()
        {
            var coll = StartDatabase().GetCollection<BsonDocument>("Docs");
            coll.InsertMany(Enumerable.Range(0, 10).Select(i => new BsonDocument { { "_id", i }, { "Kind", i % 2 == 0 ? "even" : "odd" }, { "Value", i } }));
            var filter = Builders<BsonDocument>.Filter;

            // The even values sorted descending are 8, 6, 4, 2, 0. Skip 1 and limit 2 leave 6 and
            // 4.
            var page = coll.Find(filter.Eq("Kind", "even")).Sort(Builders<BsonDocument>.Sort.Descending("Value")).Skip(1).Limit(2).ToList();
            Assert.Equal(new[] { 6, 4 }, page.Select(d => d["Value"].AsInt32));

            // Setting "Sub.Note" creates the embedded Sub document because it was not there
            // before.
            var updated = coll.UpdateOne(filter.Eq("_id", 3), Builders<BsonDocument>.Update.Set("Sub.Note", "x").Set("Value", 30));
            Assert.Equal(1, updated.ModifiedCount);
            Assert.Equal("x", coll.Find(filter.Eq("_id", 3)).First()["Sub"]["Note"].AsString);

            // _id 3 now holds 30, so Lt 5 matches 0, 1, 2 and 4: four deletions. Six documents
            // remain: 3, 5, 6, 7, 8 and 9.
            Assert.Equal(4, coll.DeleteMany(filter.Lt("Value", 5) & filter.Ne("_id", 3)).DeletedCount);
            Assert.Equal(6, coll.CountDocuments(filter.Empty));

            // Value ≥ 5 keeps 30, 5, 6, 7, 8 and 9. Even gives 6 + 8 = 14 from 2 documents; odd
            // gives 30 + 5 + 7 + 9 = 51 from 4.
            var groups = coll.Aggregate().Match(filter.Gte("Value", 5))
                .Group(new BsonDocument { { "_id", "$Kind" }, { "Total", new BsonDocument("$sum", "$Value") }, { "N", new BsonDocument("$sum", 1) } })
                .Sort(new BsonDocument("_id", 1)).ToList();
            Assert.Equal(new[] { "even", "odd" }, groups.Select(g => g["_id"].AsString));
            Assert.Equal(new[] { 14, 51 }, groups.Select(g => g["Total"].AsInt32));
            Assert.Equal(new[] { 2, 4 }, groups.Select(g => g["N"].AsInt32));
        }

        [Fact]
        public void GridFsUploadAndDownload()
        {
            // With 1000-byte chunks, 2500 bytes are stored as chunks of 1000, 1000 and 500.
            var bucket = new GridFSBucket(StartDatabase(), new GridFSBucketOptions { ChunkSizeBytes = 1000 });
            var data = Enumerable.Range(0, 2500).Select(i => (byte)i).ToArray();
            var id = bucket.UploadFromBytes("errors", data);
            Assert.Equal(data, bucket.DownloadAsBytes(id));
            // A newly generated id matches no stored file.
            Assert.Throws<GridFSFileNotFoundException>(() => bucket.DownloadAsBytes(ObjectId.GenerateNewId()));
        }

        [Fact]
        public void ArrayFiltersTagUpdatesCursorsAndErrors()
        {
            var coll = StartDatabase().GetCollection<BsonDocument>("TestDocuments");
            var tagId = new BsonBinaryData(Guid.NewGuid(), GuidRepresentation.Standard);
            var filter = Builders<BsonDocument>.Filter;
            coll.InsertOne(new BsonDocument { { "_id", 1 }, { "Version", "1" }, { "Tags", new BsonArray { new BsonDocument { { "_id", tagId }, { "Name", "deleted" } } } } });
            coll.InsertMany(Enumerable.Range(2, 5).Select(i => new BsonDocument { { "_id", i }, { "Version", i }, { "Tags", new BsonArray() } }));

            // $ne over an array path, $exists/$not, and number/string type brackets
            Assert.Equal(5, coll.CountDocuments(filter.Ne("Tags.Name", "deleted")));
            Assert.Equal(6, coll.CountDocuments(filter.Not(filter.Exists("Missing", true))));
            // Document 1's Version is the string "1", which is not compared with numbers. Lt 4
            // matches only the numeric 2 and 3.
            Assert.Equal(2, coll.CountDocuments(filter.Lt("Version", 4)));
            Assert.Equal(1, coll.CountDocuments(filter.Eq("Tags._id", tagId) | filter.Eq("_id", 99)));

            // $project with field paths, as the capture program's browse list reads summaries
            var summary = coll.Aggregate().Match(filter.Eq("_id", 1)).Project(new BsonDocument { { "Id", "$_id" }, { "TagNames", "$Tags.Name" }, { "No", "$Missing" } }).Single();
            // The projection keeps _id and adds Id and TagNames. "No" is dropped because its
            // source field is missing.
            Assert.Equal(new BsonDocument { { "_id", 1 }, { "Id", 1 }, { "TagNames", new BsonArray { "deleted" } } }, summary);

            // $addToSet skips an identical element; $pull by a sub-document condition
            var tag = new BsonDocument { { "_id", tagId }, { "Name", "deleted" } };
            // The identical tag is already present, so nothing is modified.
            Assert.Equal(0, coll.UpdateOne(filter.Eq("_id", 1), Builders<BsonDocument>.Update.AddToSet("Tags", tag)).ModifiedCount);
            // Pulls every tag whose _id matches, leaving an empty array.
            coll.UpdateOne(filter.Eq("_id", 1), Builders<BsonDocument>.Update.Pull("Tags", new BsonDocument("_id", tagId)));
            Assert.Empty(coll.Find(filter.Eq("_id", 1)).First()["Tags"].AsBsonArray);

            // getMore hands out the rest of a cursor in batches
            Assert.Equal(6, coll.Find(filter.Empty, new FindOptions { BatchSize = 2 }).ToList().Count);
            Assert.Equal(6, coll.AsQueryable().ToList().Count);

            // _id 2 already exists, so the insert fails as a duplicate key.
            var error = Assert.Throws<MongoWriteException>(() => coll.InsertOne(new BsonDocument("_id", 2)));
            Assert.Equal(ServerErrorCategory.DuplicateKey, error.WriteError.Category);
            Assert.Throws<MongoCommandException>(() => coll.Aggregate<BsonDocument>(new[] { new BsonDocument("$lookup", new BsonDocument()) }).ToList());
        }
    }
}
