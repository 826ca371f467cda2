/*
 * Stores calibration tests in MongoDB. Each test goes to the "TestDocuments" collection, its error
 * list goes to a separate GridFS file, and each machine is kept once per name and serial-number
 * pair in "Machines". The static constructor registers serializers, conventions and class maps
 * once, before the class is first used. Saving links the machine first (insert, or merge axes into
 * the stored one), then uploads the errors, then inserts the test; loading downloads the errors
 * and merges them back. Browsing projects the tests into summaries and leaves out any test tagged
 * as deleted.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Threading.Tasks;

using MongoDB.Bson;
using MongoDB.Bson.Serialization;
using MongoDB.Bson.Serialization.Conventions;
using MongoDB.Bson.Serialization.IdGenerators;
using MongoDB.Bson.Serialization.Serializers;
using MongoDB.Driver;
using MongoDB.Driver.GridFS;

using Meltazo.Calibration.Jalvifen.Models;
using Meltazo.Calibration.Jalvifen.Models.XC;

namespace Meltazo.Calibration.Jalvifen.Data
{
   public class MongoRepository : ITestDocumentRepository
   {

      /// <summary>
      /// Written as "Version" on each saved test document; MachineVersion is written on machine
      /// documents and on the machine embedded in each test.
      /// </summary>
      public const int TestDocumentVersion = 20160906;
      public const int MachineVersion = 20160906;
      #region Driver Configuration

      [SuppressMessage( "Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling" )]
      static MongoRepository()
      {
         // Guid ids are stored as standard UUIDs (the driver has no default representation).
         BsonSerializer.RegisterSerializer( new GuidSerializer( GuidRepresentation.Standard ) );

         var pack = new ConventionPack
         {
            new IgnoreExtraElementsConvention( true )
         };

         // The predicate accepts every type, so stored keys with no matching member are skipped
         // when reading instead of throwing. This covers keys this class adds itself, such as
         // "Version" or "ChannelInformation", if a model has no member for them.
         ConventionRegistry.Register( "IgnoreExtraElements", pack, x => true );


         BsonClassMap.RegisterClassMap<Identifiable>( cm =>
         {
            cm.AutoMap();
            // The Id member of every Identifiable becomes the document's _id, with GuidGenerator
            // as its id generator; ExtractId later reads that _id back as a Guid.
            cm.MapIdMember( td => td.Id ).SetIdGenerator( GuidGenerator.Instance );
         } );

         BsonClassMap.RegisterClassMap<TestDocument>( cm =>
         {
            cm.AutoMap();
            // These members are mapped explicitly on top of what AutoMap picks up.
            cm.MapField( td => td.Errors );
            cm.MapField( td => td.EnvironmentalLog );
            cm.MapField( td => td.EquipmentList );
            cm.MapField( td => td.Tags );
         } );

         BsonClassMap.RegisterClassMap<TestMethod>( cm =>
         {
            cm.AutoMap();
            cm.MapField( t => t.Targets );
            // TargetSequence is not stored; Targets carries the data instead.
            cm.UnmapProperty( t => t.TargetSequence );
         } );

         BsonClassMap.RegisterClassMap<TriggerSettings>( cm =>
         {
            cm.AutoMap();
            // TriggerLimit is left out of the stored trigger settings.
            cm.UnmapProperty( t => t.TriggerLimit );
         } );

         BsonClassMap.RegisterClassMap<MachineDefinition>( cm =>
         {
            cm.AutoMap();
            cm.MapField( t => t.Axes );
         } );

         // DateTime values are converted to local time on read.
         BsonSerializer.RegisterSerializer( typeof( DateTime ), new DateTimeSerializer( DateTimeKind.Local ) );
      }

      #endregion

      #region Constructors

      /// <summary>
      /// Takes the connection string from the application settings.
      /// </summary>
      public MongoRepository( string databaseName )
         : this( Properties.Settings.Default.MongoConnectionString, databaseName )
      {
      }

      public MongoRepository( string connectionString, string databaseName )
      {
         m_client = new MongoClient( connectionString );            
         m_db = m_client.GetDatabase( databaseName );
         // Both collections are typed as BsonDocument so that keys such as Version, ErrorsId and
         // ChannelInformation can be added or removed without model types for them.
         m_testDocCollection = m_db.GetCollection<BsonDocument>( "TestDocuments" );
         m_machineCollection = m_db.GetCollection<BsonDocument>( "Machines" );
         // The bucket uses the driver's default name and holds one errors file per saved test.
         m_gridFs = new GridFSBucket( m_db );
      }

      #endregion

      #region Migration

      /// <summary>
      /// Adds a test that carries no separate channel list (the migration console's import).
      /// </summary>
      public Task<Guid> Add( TestDocument document )
      {
         // The test is stored with an empty ChannelInformation array.
         return SaveTestAsync( document, Enumerable.Empty<ChannelInformation>() );
      }

      /// <summary>
      /// Empties the store: tests, machines and the tests' error files.
      /// </summary>
      public async Task DeleteAll()
      {
         await m_testDocCollection.DeleteManyAsync( FilterDefinition<BsonDocument>.Empty );
         await m_machineCollection.DeleteManyAsync( FilterDefinition<BsonDocument>.Empty );
         // Dropping the bucket removes its files and chunks collections, so every error blob goes
         // with the tests.
         await m_gridFs.DropAsync();
      }

      #endregion

      #region ITestDocumentRepository Implementation

      public Task<IEnumerable<TestSummary>> BrowseTestSummariesAsync()
      {
         var filter = Builders<BsonDocument>.Filter;

         // A not-equal test on the array path "Tags.Name" matches only when no tag has that name,
         // and also when there are no tags. The match is case-sensitive, so only these three
         // spellings are excluded.
         var deletedFilter =
            filter.Ne( "Tags.Name", "deleted" ) &
            filter.Ne( "Tags.Name", "Deleted" ) &
            filter.Ne( "Tags.Name", "DELETED" );

         return BrowseTestSummariesInternal( deletedFilter );
      }

      public Task<IEnumerable<TestSummary>> BrowseAngularOrLinearTestSummaries()
      {
         var filter = Builders<BsonDocument>.Filter;
         var deletedFilter =
             filter.Ne( "Tags.Name", "deleted" ) &
             filter.Ne( "Tags.Name", "Deleted" ) &
             filter.Ne( "Tags.Name", "DELETED" ) &
             ( filter.Eq( "TestMethod.MeasurementMode", MeasurementMode.Linear ) |
             filter.Eq( "TestMethod.MeasurementMode", MeasurementMode.Angular ) );
         return BrowseTestSummariesInternal( deletedFilter );
      }

      public Task<IEnumerable<TestSummary>> BrowseTestSummariesWithMeasurementMode( MeasurementMode mode )
      {
         var filter = Builders<BsonDocument>.Filter;
         var deletedFilter =
            filter.Ne( "Tags.Name", "deleted" ) &
            filter.Ne( "Tags.Name", "Deleted" ) &
            filter.Ne( "Tags.Name", "DELETED" ) &
            filter.Eq( "TestMethod.MeasurementMode", mode );
         return BrowseTestSummariesInternal( deletedFilter );
      }

      public Task<IEnumerable<TestSummary>> BrowseTestSummariesWithoutMeasurementMode( MeasurementMode mode )
      {
         var filter = Builders<BsonDocument>.Filter;
         var deletedFilter =
            filter.Ne( "Tags.Name", "deleted" ) &
            filter.Ne( "Tags.Name", "Deleted" ) &
            filter.Ne( "Tags.Name", "DELETED" ) &
            filter.Ne( "TestMethod.MeasurementMode", mode );
         return BrowseTestSummariesInternal( deletedFilter );
      }

      private async Task<IEnumerable<TestSummary>> BrowseTestSummariesInternal( FilterDefinition<BsonDocument> match )
      {
         // Flattens nested fields into the top-level names that TestSummary deserializes from.
         // Channels carries the whole array so that ConvertToTestSummary can read the first
         // channel's name.
         BsonDocument projection = new BsonDocument
         {
            { "Id", "$_id" },
            { "StartDate", "$StartDate" },
            { "AutoDetectAxis", "$TestMethod.AutoDetectAxis" },
            { "MeasurementMode", "$TestMethod.MeasurementMode" },
            { "AxisName", "$TestMethod.AxisDefinition.AxisName" },
            { "FirstTarget", "$TestMethod.TargetTemplate.FirstTarget" },
            { "LastTarget", "$TestMethod.TargetTemplate.LastTarget" },
            { "Interval", "$TestMethod.TargetTemplate.TargetInterval" },
            { "NumberOfRuns", "$TestMethod.NumberOfRuns" },
            { "IsBidirectional", "$TestMethod.IsBidirectional" },
            { "IsMaterialTemperatureFixed", "$TestMethod.IsMaterialTemperatureFixed" },
            { "FixedMaterialTemperature", "$TestMethod.FixedMaterialTemperature" },
            { "TargetSequenceKind", "$TestMethod.TargetSequenceKind" },
            { "TriggerMode", "$TestMethod.TriggerSettings.TriggerMode" },
            { "RandomTargets", "$TestMethod.RandomTargets" },
            { "Channels", "$ChannelInformation" },
            { "MachineName", "$MachineDefinition.MachineName" },
            { "SerialNumber", "$MachineDefinition.SerialNumber" },
            { "Tags", "$Tags" }
         };

         var result = await m_testDocCollection.Aggregate()
             .Match( match )
             .Project( projection )
             .ToListAsync();

         var list = new List<TestSummary>();
         foreach (var doc in result)
            list.Add( ConvertToTestSummary( doc ) );

         // The ordering and de-duplication are deferred and run each time the caller enumerates
         // the result.
         return list.OrderByDescending( x => x.StartDate ).Distinct( new TestSummaryComparer() );
      }


      private static TestSummary ConvertToTestSummary( BsonDocument doc )
      {
         var result = BsonSerializer.Deserialize<TestSummary>( doc );
         // For MultiAxis the channel name is built from the axis name, e.g. AxisName "X" gives
         // "XTX".
         if (result.MeasurementMode == MeasurementMode.MultiAxis)
            result.ChannelName = result.AxisName + "T" + result.AxisName;
         else
            result.ChannelName = doc.GetElement( "Channels" ).Value.AsBsonArray.First().AsBsonDocument.GetElement( "ChannelName" ).Value.AsString;

         return result;
      }

      public async Task<TestDocument> LoadTestDocumentAsync( Guid testDocumentId )
      {
         // The Guid is matched in the standard UUID form registered above.
         var filter = Builders<BsonDocument>.Filter.Eq( "_id", testDocumentId );
         var cursor = await m_testDocCollection.FindAsync(filter);
         var bsonDoc = cursor.FirstOrDefault();

         // An unknown id returns null rather than throwing.
         if (bsonDoc == null)
            return null;

         // A test without an ObjectId "ErrorsId" throws here.
         var id = bsonDoc.GetValue( "ErrorsId" ).AsObjectId;

         var b = await m_gridFs.DownloadAsBytesAsync( id );
         var errorsDoc = BsonSerializer.Deserialize<BsonDocument>( b );
         bsonDoc.Remove( "ErrorsId" );
         // The downloaded document holds a single "Errors" key. Swapping ErrorsId for it restores
         // the shape the test had before SaveTestAsync split it.
         bsonDoc.AddRange( errorsDoc );

         return BsonSerializer.Deserialize<TestDocument>( bsonDoc );
      }

      public void SaveTest( TestDocument document, IEnumerable<ChannelInformation> channels )
      {
         // Blocks the calling thread until the save finishes; failures surface wrapped in an
         // AggregateException.
         SaveTestAsync( document, channels ).Wait();
      }
 

      public async Task<Guid> SaveTestAsync( TestDocument document, IEnumerable<ChannelInformation> channels )
      {
         // Must run before serialization, because it replaces document.MachineDefinition with the
         // stored machine, which carries the database Id and the merged axes.
         await LinkMachine( document );

         var bson = document.ToBsonDocument();
         bson.Add( "Version", TestDocumentVersion );
         // Needs a non-null MachineDefinition sub-document, otherwise AsBsonDocument throws.
         bson["MachineDefinition"].AsBsonDocument.Add( "Version", MachineVersion );
         bson.Add( "ChannelInformation", new BsonArray(
            channels.Select( x => x.ToBsonDocument() ) ) );

         // Moves the Errors value out of the test into its own BSON blob. This keeps a large error
         // list from counting toward the test document's size limit.
         var errorsDoc = new BsonDocument();
         errorsDoc.Add( "Errors", bson.GetValue( "Errors" ) );
         bson.Remove( "Errors" );
         var b = errorsDoc.ToBson();

         // The GridFS file is named after the test title; names need not be unique, because the
         // test links to the file through ErrorsId.
         var name = document.TestInfo.TestTitle;
         var id = await m_gridFs.UploadFromBytesAsync( name, b );
         bson.Add("ErrorsId", id);

         await m_testDocCollection.InsertOneAsync( bson );
         // The id is read back from the _id of the inserted document.
         document.Id = ExtractId( bson );

         return document.Id;
      }



      /// <summary>
      /// Identifies a machine by its name and serial number together.
      /// </summary>
      private async Task LinkMachine( TestDocument document )
      {
         var filterBuilder = Builders<BsonDocument>.Filter;
         var filter = filterBuilder.Eq( "MachineName", document.MachineDefinition.MachineName )
            & filterBuilder.Eq( "SerialNumber", document.MachineDefinition.SerialNumber );

         var cursor = await m_machineCollection.FindAsync( filter );
         var dbMNDoc = cursor.FirstOrDefault();

         // Machine not found, add new
         if (dbMNDoc == null)
         {
            // Sets the Id to Guid.Empty before serializing the new machine, then reads back the
            // stored _id after the insert.
            document.MachineDefinition.Id = Guid.Empty;
            var mnDoc = document.MachineDefinition.ToBsonDocument();
            mnDoc.Add( "Version", MachineVersion );
            await m_machineCollection.InsertOneAsync( mnDoc );
            document.MachineDefinition.Id = ExtractId( mnDoc );
         }
         // We found the machine, update it with the current axes
         else
         {
            // Stamps Version on the fetched document before it is turned into a MachineDefinition.
            if (!dbMNDoc.TryGetElement( "Version", out var element ))
            {
               dbMNDoc.Add( "Version", MachineVersion );
            }
            else
            {
               dbMNDoc["Version"] = MachineVersion;
            }

            var dbMN = BsonSerializer.Deserialize<MachineDefinition>( dbMNDoc );


            // Merges axes by name: an incoming axis replaces the stored one with the same name,
            // and new names are appended. Stored axes missing from the test are kept. Example:
            // stored X, Y plus incoming Y', Z gives X, Y', Z.
            foreach (var axis in document.MachineDefinition.Axes)
            {
               var result = dbMN.Axes.FirstOrDefault( x => x.AxisName == axis.AxisName );
               if (result == null)
                  dbMN.Axes.Add( axis );
               else
                  dbMN.Axes[dbMN.Axes.IndexOf( result )] = axis;
            }
            // Axes and Version are written in two separate updates on the same _id.
            await m_machineCollection.UpdateOneAsync
               (
                  Builders<BsonDocument>.Filter.Eq( "_id", dbMN.Id ),
                  Builders<BsonDocument>.Update.Set( "Axes", dbMN.Axes )
               );
            await m_machineCollection.UpdateOneAsync
               (
                  Builders<BsonDocument>.Filter.Eq( "_id", dbMN.Id ),
                  Builders<BsonDocument>.Update.Set( "Version", MachineVersion )
               );
            // The saved test then embeds the stored machine with all of its merged axes, not only
            // the axes the test supplied.
            document.MachineDefinition = dbMN;
         }
         
      }

      private static Guid ExtractId( BsonDocument bson )
      {
         // Throws if _id is not a Guid.
         return bson.GetElement( "_id" ).Value.AsGuid;
      }

      #endregion

      #region Fields

      MongoClient m_client;
      IMongoDatabase m_db;
      GridFSBucket m_gridFs;
      IMongoCollection<BsonDocument> m_machineCollection;
      IMongoCollection<BsonDocument> m_testDocCollection;

      #endregion

   }/* class MongoRepository */
}/* namespace Data */
