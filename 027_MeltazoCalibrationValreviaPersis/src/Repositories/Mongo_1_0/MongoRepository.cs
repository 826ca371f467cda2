/*
 * Stores calibration tests in MongoDB and turns them back into analysis documents. Each test is
 * one BSON document in the TestDocuments collection. Its Errors array is split off into a GridFS
 * file whose ObjectId is kept under ErrorsId, and full loads and exports download that file and
 * merge it back before deserializing. ExtractTestDocument first rebuilds the sorted target list
 * and the pseudo-target state in instance fields, then builds the method, channels, runs and
 * environment log that read them. Tags are an array inside each test, changed in place, with a
 * system "deleted" tag serving as soft deletion. Import and export pass tests through a temporary
 * folder as JSON-based files, zipped on export and linked to documents in the Machines collection
 * on import.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using System.Threading.Tasks;
using System.Xml.Linq;
using Meltazo.Calibration.Valrevia.Infrastructure.Constants;
using Meltazo.Calibration.Valrevia.Infrastructure.DataAccess;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.LorveVik;
using Meltazo.Calibration.Valrevia.LorveVik.Data;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.Valrevia.Model.Machine;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models;
using Meltazo.Calibration.Valrevia.Persistence.Writers;
using Meltazo.Calibration.Sensors;
using MongoDB.Bson;
using MongoDB.Bson.IO;
using MongoDB.Bson.Serialization;
using MongoDB.Bson.Serialization.Conventions;
using MongoDB.Bson.Serialization.IdGenerators;
using MongoDB.Bson.Serialization.Serializers;
using MongoDB.Driver;
using MongoDB.Driver.GridFS;
using Newtonsoft.Json;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.UnitService.Interface;
using IDatabaseConfigurationService = Meltazo.Calibration.Valrevia.Infrastructure.Library.Services.IDatabaseConfigurationService;
using Tag = Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models.Tag;
using Target = Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models.Target;
using TargetSequenceKind = Meltazo.Calibration.Valrevia.Model.Constants.TargetSequenceKind;
using SensorStatus = Meltazo.Calibration.Sensors.SensorStatus;
using SoftwareRecord = Meltazo.Calibration.Valrevia.Model.Library.SoftwareRecord;
namespace Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0
{
    /// <summary>
    /// Repository triggered on an instance of MongoDB. It targets versions 2.6.4 and above.
    /// </summary>
    public class MongoRepository : ITestRepository, ISupportDeletion<Guid>, ISupportTagging<Guid>, ISupportImportExport<Guid>
    {
        #region Private Members

        /// <summary>
        /// Time unit resolved once at construction; trigger dwell, trigger period and the averaging
        /// period are all expressed in it.
        /// </summary>
        private readonly IUnit m_seconds;

        /// <summary>
        /// BSON value for the current machine document structure.
        /// </summary>
        public const int MachineVersion = 20160906;

        /// <summary>
        /// BSON value for the current TestDocument structure.
        /// </summary>
        public const int TestDocumentVersion = 20160906;

        /// <summary>
        /// The uniqueID value of this repository as an assembly.
        /// </summary>
        public const string TestRepositoryId = "Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.MongoRepository";

        /// <summary>
        /// Metres, fixed for the life of the instance; ISO-10360 readings and their synthetic
        /// channel use it, while other channels take their units from the stored channel
        /// information.
        /// </summary>
        private readonly IUnit m_errorUnit;
        /// <summary>
        /// Supplies localized texts for the loading and connection errors and for the missing-data
        /// note.
        /// </summary>
        private readonly IStringService m_stringService;
        private readonly IUnitService m_unitService;
        private MongoClient m_client;
        private IMongoDatabase m_db;
        /// <summary>
        /// Bucket in the same database that holds each test's serialized Errors document,
        /// referenced from the test by its ErrorsId field.
        /// </summary>
        private GridFSBucket m_gridFs;
        /// <summary>
        /// Set from the system tags of the test most recently converted by ExtractTestDocument; the
        /// run builders and GetTestAsync read it afterwards, so it is per-load state rather than
        /// configuration.
        /// </summary>
        private bool m_isTestIncomplete;
        private IMongoCollection<BsonDocument> m_machineCollection;
        /// <summary>
        /// Sorted targets of the most recently converted test, written by ExtractTestDocument
        /// before GetTestMethod and the run builders read it.
        /// </summary>
        private IEnumerable<Target> m_targets;
        /// <summary>
        /// Reset to metres at the start of every load and switched to the position-number unit by
        /// GenerateTargets when pseudo-targets are added.
        /// </summary>
        private IUnit m_targetUnit;
        private IMongoCollection<BsonDocument> m_testDocCollection;
        /// <summary>
        /// Created anew by every Export call, bound to that call's destination folder.
        /// </summary>
        private XL80Exporter m_xl80Exporter;
        /// <summary>
        /// Prefix of the import tag names; import builds tags from it, and export and re-import use
        /// it to find and strip earlier import tags.
        /// </summary>
        private readonly string importedString="imported on ";
        #endregion Private Members

        #region Construction

        /// <summary>
        /// Initializes static members of the <see cref="MongoRepository"/> class.
        /// </summary>
        static MongoRepository()
        {
            // Guids are stored in the standard binary form; registered before any class map looks
            // the Guid serializer up.
            BsonSerializer.RegisterSerializer(new GuidSerializer(GuidRepresentation.Standard));
            // this is the code for setting up the mongodb driver to ignore extra elements in the document when deserializing back into POCO classes
            var pack = new ConventionPack { new IgnoreExtraElementsConvention(true) };
            // The predicate matches every type, so BSON elements without a mapped member, such as
            // ErrorsId when header scans deserialize a test, are skipped instead of failing. It is
            // registered before the class maps below because AutoMap applies the conventions
            // registered at the moment it runs.
            ConventionRegistry.Register("IgnoreExtraElements", pack, (x) => true);

            // now tell it how to serialize the elements
            BsonClassMap.RegisterClassMap<Identifiable>(cm =>
            {
				cm.AutoMap();
				// Guid ids are stored as _id in the standard binary form, which is the shape that
				// Filter.Eq("_id", guid) and AsGuid reads elsewhere in this class expect.
				cm.MapIdMember(td => td.Id).SetIdGenerator(GuidGenerator.Instance);
            });

            // Besides AutoMap's defaults, Errors, EnvironmentalLog, EquipmentList and Tags are
            // mapped explicitly, so they are written and read with every test.
            BsonClassMap.RegisterClassMap<TestDocument>(cm =>
            {
                cm.AutoMap();
                cm.MapField(td => td.Errors);
                cm.MapField(td => td.EnvironmentalLog);
                cm.MapField(td => td.EquipmentList);
                cm.MapField(td => td.Tags);
            });

            // Tags are stored inside each test's Tags array; their TestDocuments list is kept out
            // of BSON.
            BsonClassMap.RegisterClassMap<Tag>(cm =>
            {
                cm.AutoMap();
                cm.UnmapProperty(t => t.TestDocuments);
            });

            // The method stores its Targets list, while TargetSequence is not persisted.
            BsonClassMap.RegisterClassMap<Models.TestMethod>(cm =>
            {
                cm.AutoMap();
                cm.MapField(t => t.Targets);
                cm.UnmapProperty(t => t.TargetSequence);
            });

            BsonClassMap.RegisterClassMap<TriggerSettings>(cm =>
            {
                cm.AutoMap();
                cm.UnmapProperty(t => t.TriggerLimit);
            });

            BsonClassMap.RegisterClassMap<MachineDefinition>(cm =>
            {
                cm.AutoMap();
                cm.MapField(t => t.Axes);
            });

            // Axes are stored inside machine documents without their TestMethods list.
            BsonClassMap.RegisterClassMap<AxisDefinition>(cm =>
            {
                cm.AutoMap();
                cm.UnmapProperty(t => t.TestMethods);
            });

            // DateTimes read back from BSON are converted to local time. Like the other
            // registrations here this is process-wide, and registering a second serializer for the
            // same type throws, which is why it happens once in the static constructor.
            BsonSerializer.RegisterSerializer(new DateTimeSerializer(DateTimeKind.Local));
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="MongoRepository"/> class.
        /// </summary>
        /// <param name="unitService">The unit service.</param>
        /// <param name="stringService">The string service.</param>
        /// <param name="configurationService">The database configuration service.</param>
        public MongoRepository(IUnitService unitService, IStringService stringService,
            IDatabaseConfigurationService configurationService)
        {
            m_unitService = unitService;
            m_stringService = stringService;

            // Target and error units both start as metres; only the target unit is later
            // reassigned per load.
            m_seconds = m_unitService.FindUnit("seconds", "UT_TIME");
            m_targetUnit = m_unitService.FindUnit("metres", "UT_LENGTH");
            m_errorUnit = m_unitService.FindUnit("metres", "UT_LENGTH");

            // The database name comes from application settings, while the connection string comes
            // from the configuration service.
            var repositoryName = Persistence.Properties.Settings.Default.MongoRepositoryName;

            // get the connection
            var cb = new ConnectionBuilder(configurationService);
            // MongoClient connects lazily, so an unreachable server shows up as a TimeoutException
            // on the first query rather than here.
            m_client = new MongoClient(cb.CreateMongoDbConnectionString());
            m_db = m_client.GetDatabase(repositoryName);
            m_testDocCollection = m_db.GetCollection<BsonDocument>("TestDocuments");
            m_machineCollection = m_db.GetCollection<BsonDocument>("Machines");
            // The bucket uses the driver's default bucket name in this database; ReadTestDocument
            // uploads into it and the load and export paths download from it.
            m_gridFs = new GridFSBucket(m_db);
        }

        #endregion Construction

        #region Public Properties

        /// <summary>
        /// Gets a value indicating whether or not an extra hidden target is present at the neutral target position, 
        /// addressing a "feature" in CARTO: Telesto that prevents a gauge block test being used for XL-80 calibration.
        /// </summary>
        public bool PseudoTargetsAdded { get; private set; }

        /// <summary>
        /// Gets the fixed position of the single target.
        /// </summary>
        public double SingleTargetPosition { get; private set; }

        #endregion Public Properties

        #region Public Methods

        /// <summary>
        /// Add tag for the specified test.
        /// </summary>
        /// <param name="testId">Test parameter</param>
        /// <param name="tagName">The tag parameter</param>
        /// <returns>If addition successful.</returns>
        public bool AddTag(Guid testId, string tagName)
        {
            try
            {
                // GetTestTagMappings deserializes every test in the collection, so finding a
                // single test costs a full scan.
                var data = GetTestTagMappings().FirstOrDefault(td => td.Id == testId);
                var result = false;
                // Stored names are compared with the lowercased request; since names are stored
                // lowercased, "Axis" and "axis" count as one tag. A missing test or an existing
                // name leaves result false and writes nothing.
                if (data != null && data.Tags.All(t => t.Name != tagName.ToLower()))
                {
                    var filter = Builders<BsonDocument>.Filter.Eq("_id", testId);
                    // Every new tag gets a fresh random _id; RemoveTag and Restore later pull tags
                    // by that id.
                    var buildDocument = new BsonDocument()
                        .Add("_id", new BsonBinaryData(Guid.NewGuid(), GuidRepresentation.Standard))
                        .Add("Name", tagName.ToLower())
                        .Add("UserDefined", "true");
                    // AddToSet skips only exact duplicates, and the fresh _id makes each document
                    // unique, so the name check above is what keeps tag names single per test.
                    var update = Builders<BsonDocument>.Update.AddToSet("Tags", buildDocument);
                    m_testDocCollection.UpdateOne(filter, update);
                    result = true;
                }
                return result;
            }
            catch
            {
                // Any failure, such as a lost connection or a stored test without a Tags array, is
                // reported as false instead of thrown.
                return false;
            }
        }


        /// <summary>
        /// Compare which version of a DB is being used. To support backward loading.
        /// </summary>
        /// <returns>
        /// Returns if comparison is successful.
        /// </returns>
        public bool ComapareDBMigrations()
        {
            return true;
        }

        /// <summary>
        /// Tag as deleted.
        /// </summary>
        /// <param name="entity">test Id</param>
        /// <returns>If tagging successful.</returns>
        public bool Delete(Guid entity)
        {
            try
            {
                var data = GetTestTagMappings().FirstOrDefault(td => td.Id == entity);
                var result = false;
                // Soft deletion: the test stays in the collection and only gains a system tag with
                // this name; GetAllTagsAsync skips such tests and Restore pulls the tag again.
                const string deletedTagName = "deleted";
                // The check is case-insensitive and covers user tags too, so deleting an already
                // deleted test returns false and adds nothing.
                if ((data != null) &&
                    (!data.Tags.Select(x => x.Name.ToLower()).Contains(deletedTagName.ToLower())))
                {
                    var filter = Builders<BsonDocument>.Filter.Eq("_id", entity);
                    // UserDefined is false so the tag counts as a system tag: GetTagsForTest does
                    // not list it and Restore only matches this kind.
                    var buildDocument = new BsonDocument()
                        .Add("_id", new BsonBinaryData(Guid.NewGuid(), GuidRepresentation.Standard))
                        .Add("Name", deletedTagName.ToLower())
                        .Add("UserDefined", "false");
                    var update = Builders<BsonDocument>.Update.AddToSet("Tags", buildDocument);
                    m_testDocCollection.UpdateOne(filter, update);
                    result = true;
                }
                return result;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// This method exports multiple tests from the repository
        /// without being converted to a Calibration test document.
        /// </summary>
        /// <param name="tests">The id and name of the tests to export.</param>
        /// <param name="folderPath">The destination folder for exported data.
        /// </param>
        public void Export(IDictionary<Guid, string> tests, string folderPath)
        {
            // Each test is fully loaded through GetTestAsync and its converted calibration
            // document is handed to the exporter, one test at a time.
            m_xl80Exporter = new XL80Exporter(m_unitService, folderPath);
            foreach (KeyValuePair<Guid, string> pair in tests)
            {
                // Blocks on each load in turn. Every id must exist: GetTestAsync yields null for
                // an unknown id, and reading TestDoc from null throws, ending the export.
                var result = GetTestAsync(pair.Key).Result;
                ITestDocument testDoc = result.TestDoc;
                m_xl80Exporter.Export(testDoc);
            }
        }

    #region ISupportZipExportImport_impplementation

        /// <summary>
        /// Exports one or more tests to Zip format.
        /// </summary>
        /// <param name="tests">List of tests to be exported from the database.</param>
        /// <param name="folderPath">The folder where the file will be saved.</param>
        /// <returns>The names and statuses of the tests</returns>
        public Dictionary<string, string> ExportSetOfTests(IDictionary<Guid, string> tests, string folderPath)
        {
            var extractResult = new Dictionary<string, string>();

            // Files are staged in a fresh random temp folder so the archive contains only this
            // export's files.
            var tempFolderPath = GetTemporaryDirectory();

            ExportToTestDocument(tests, extractResult, tempFolderPath);

            // The archive name is fixed, so each export replaces any ExportedTests.carto already
            // in the destination folder.
            var filePathName = Path.Combine(folderPath, "ExportedTests.carto");
            if (File.Exists(filePathName))
            {
                File.Delete(filePathName);
            }

            // With includeBaseDirectory false, the .mcarto files and Repo.version sit at the root
            // of the archive.
            ZipFile.CreateFromDirectory(tempFolderPath, filePathName,
                CompressionLevel.Optimal, false);
            // The staging folder is removed only after the archive is written; the returned map
            // holds SUCCESS or FAILED per test, plus a version entry if that file could not be
            // written.
            Directory.Delete(tempFolderPath, true);
            return extractResult;
        }

        /// <summary>
        /// Exports multiple test from the repository to mcarto files
        /// without being converted to a Calibration test document.
        /// </summary>
        /// <param name="tests">The tests to export.</param>
        /// <param name="extractResult">The extract result.</param>
        /// <param name="tempFolderPath">The temp folder path.</param>
        [SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times")]
        private void ExportToTestDocument(IDictionary<Guid, string> tests,
            Dictionary<string, string> extractResult, string tempFolderPath)
        {
            // The version file is written only when there is something to export; a failure is
            // recorded under "Version information" but the tests are still exported.
            if (tests.Count > 0)
            {
                // insert version information Repository version identifier
                try
                {
                    SaveVersionFile(tempFolderPath);
                }
                catch (Exception)
                {
                    extractResult.Add("Version information", "FAILED");
                }
            }
            foreach (KeyValuePair<Guid, string> pair in tests)
            {
                try
                {
                    // An empty id is skipped without any entry in the results, as is an id with no
                    // stored document.
                    if (pair.Key != Guid.Empty && ReferenceEquals(m_testDocCollection, null) == false)
                    {
                        // Characters not allowed in file names become underscores; the sanitized
                        // name is both the file name and the success key.
                        string nameTest = ValidatePathForInvalidChars(pair.Value);

                        string fullFilePath = Path.Combine(tempFolderPath, nameTest + ".mcarto");

                        var filter = Builders<BsonDocument>.Filter.Eq("_id", pair.Key);
                        var document = m_testDocCollection.Find(filter).FirstOrDefault();
                        if (document != null)
                        {
                            // The downloaded GridFS content is a document with a single Errors
                            // element, which takes the place of ErrorsId so the BSON deserializes
                            // as a whole test again. A document without ErrorsId makes GetValue
                            // throw and the test is reported FAILED.
                            var errorId = document.GetValue("ErrorsId").AsObjectId;
                            var errors = BsonSerializer.Deserialize<BsonDocument>(m_gridFs.DownloadAsBytes(errorId));
                            document.Remove("ErrorsId");
                            document.AddRange(errors);
                            var doc = BsonSerializer.Deserialize<TestDocument>(document);

                            // Import tags record when a test entered this database, so they are
                            // stripped before export and the next import adds fresh ones. Only the
                            // first system import tag and a user tag of the same name are removed.
                            var importedTagSYS = doc.Tags.Where(t => !t.UserDefined && t.Name.Contains(importedString)).FirstOrDefault();
                            if (! (importedTagSYS==null))
                            {
                                var importedTagUD = doc.Tags.Where(t => t.UserDefined && t.Name.Equals(importedTagSYS.Name)).FirstOrDefault();
                                doc.Tags.Remove(importedTagUD);
                                doc.Tags.Remove(importedTagSYS);
                            }

                            // PreserveReferencesHandling.Objects writes $id and $ref markers for
                            // objects reached more than once; ImportSetOfTests builds its
                            // serializer with the same setting so those references are restored on
                            // reading.
                            var serializer = JsonSerializer.Create(new JsonSerializerSettings
                            {
                                PreserveReferencesHandling = PreserveReferencesHandling.Objects
                            });
                            using (var ms = new MemoryStream())
                            {
                                using (var sw = new StreamWriter(ms))
                                {
                                    using (var writer = new JsonTextWriter(sw))
                                    {
                                        serializer.Serialize(writer, doc);
                                        // Flushing pushes the buffered JSON through the
                                        // StreamWriter into the MemoryStream, so the length check
                                        // below sees the real size.
                                        writer.Flush();
                                        // only save the json data to disk if the serializer actually wrote something, otherwise
                                        // acknowledge a failure to save although the exception will be a better indicator of what went wrong
                                        if (ms.Length > 0)
                                        {
                                            var testdata = ms.ToArray();
                                            var testContent = new MetadataGenerator();
                                            // Transform takes the raw JSON bytes and writes the
                                            // .mcarto file; ImportSetOfTests reverses it with
                                            // TransformInv.
                                            testContent.Transform(testdata, fullFilePath);
                                            extractResult.Add(nameTest, "SUCCESS");
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
                catch (Exception)
                {
                    // Failures are keyed by the test name as given, while successes use the
                    // sanitized name.
                    extractResult.Add(pair.Value, "FAILED");
                }
            }
        }

        /// <summary>
        /// Imports multiple tests to repository
        /// </summary>
        /// <param name="zipFilePath">The zip file path.</param>
        /// <returns>The names and statuses of the tests</returns>
        public Dictionary<string, string> ImportSetOfTests(string[] zipFilePath)
        {
            var importResult = new Dictionary<string, string>();

            var tempFolderPath = GetTemporaryDirectory();

            // Every given archive is extracted into the temp folder; the returned list of
            // extracted file paths drives the loop below.
            var fileList = DataArchiver.UnzipAndExtractTests(zipFilePath, tempFolderPath);
            // Same reference-preserving settings as export, so $id and $ref markers written there
            // resolve here.
            var serializer = JsonSerializer.Create(new JsonSerializerSettings
            {
                PreserveReferencesHandling = PreserveReferencesHandling.Objects
            });
            // One tag name per batch: the prefix followed by today's date as dd/MM/yyyy under the
            // invariant culture, so the separator is always "/". This three-word shape is what
            // CheckToSeeIfImportedTagExist recognises.
            var importedTagName = importedString + DateTime.Today.Date.ToString("dd/MM/yyyy", CultureInfo.InvariantCulture);
            // The same two Tag instances, with the same ids, go into every test of the batch: this
            // user-defined copy shows up among the test's tags, and the system copy below is what
            // export uses to find and strip both.
            Tag importedTagUD = new Tag()
            {
                Id = Guid.NewGuid(),
                Name = importedTagName,
                UserDefined = true
            };
             Tag importedTagSYS = new Tag()
             {
                 Id = Guid.NewGuid(),
                 Name = importedTagName,
                 UserDefined = false
             };
            foreach (var fileName in fileList)
            {
                // Repo.version, and any other file ending in .version, carries no test and is
                // skipped.
                if (!IsVersionFile(fileName))
                {
                    try
                    {
                        var metaContent = new MetadataGenerator();
                        // TransformInv yields the text to deserialize; an empty result means the
                        // file itself is read as plain JSON.
                        string updatedContent = metaContent.TransformInv(fileName);

                        if (string.IsNullOrEmpty(updatedContent))
                        {
                            using (TextReader tr = new StreamReader(fileName))
                            {
                                ReadTestDocument(importResult, serializer, fileName, tr, importedTagUD, importedTagSYS);
                            }
                        }
                        else
                        {

                            using (TextReader tr = new StreamReader(GenerateStreamFromString(updatedContent)))
                                ReadTestDocument(importResult, serializer, fileName, tr, importedTagUD, importedTagSYS);
                        }
                    }
                    catch (TimeoutException)
                    {
                        // Timeouts become a localized cannot-connect message; MongoClient reports
                        // an unreachable server this way.
                        throw new TimeoutException(m_stringService.GetString("CannotConnectToDatabase"));
                    }
                    catch (Exception)
                    {
                        // Any other failure is recorded and rethrown, so the import stops at that
                        // file, tests already inserted stay in the database, and the caller
                        // receives the exception instead of the result map.
                        importResult.Add(Path.GetFileNameWithoutExtension(fileName),
                            "FAILED");
                        throw;
                    }
                }
            }

            return importResult;
        }

        #endregion ISupportZipExportImport_impplementation

        /// <summary>
        /// Gets the headers of all tests that are not test method templates.
        /// </summary>
        /// <returns>List of test headers</returns>
        public Task<IEnumerable<TestHeader>> GetAllHeadersAsync()
        {
            // A cold task started below, so the scan runs on the thread pool; documents are
            // deserialized without their GridFS errors, which a header does not need.
            var asyncTask = new Task<IEnumerable<TestHeader>>(() =>
            {
                var headers = new List<TestHeader>();
                try
                {
                    foreach (var query in m_testDocCollection.AsQueryable())
                    {
                        var bsonDoc = BsonSerializer.Deserialize<BsonDocument>(query);
                        var td = BsonSerializer.Deserialize<TestDocument>(bsonDoc);
                        var header = new TestHeader();
                        ExtractTestHeader(td, header);
                        // The match on "TestMethod" is exact and case-sensitive.
                        if (header.SystemTags.FirstOrDefault(c => c.Equals("TestMethod")) == null)
                        {
                            headers.Add(header);
                        }
                    }
                }
                catch (Exception)
                {
                    // return the headers read so far
                }
                // The first document that fails to convert ends the scan; headers gathered before
                // it are still returned, so a short list does not by itself signal an error.
                return headers;
            });
            asyncTask.Start();
            return asyncTask;
        }

        /// <summary>
        /// Gets the distinct user defined tags of all tests that are not deleted.
        /// </summary>
        /// <returns>List of tag names</returns>
        public Task<IEnumerable<string>> GetAllTagsAsync()
        {
            var asyncTask = new Task<IEnumerable<string>>(() =>
            {
                var tags = new List<string>();
                try
                {
                    var mappings = GetTestTagMappings();
                    const string deletedTagName = "deleted";
                    foreach (var mapping in mappings)
                    {
                        // A "deleted" tag of either kind, in any case, excludes the whole test;
                        // from the remaining tests only user-defined tags are collected.
                        if (!mapping.Tags.ToList().Exists(tg => tg.Name.ToLower() == deletedTagName.ToLower()))
                        {
                            foreach (var tag in mapping.Tags)
                            {
                                if (tag.UserDefined)
                                {
                                    tags.Add(tag.Name);
                                }
                            }
                        }
                    }
                }
                catch (Exception)
                {
                    // return the tags read so far
                }
                // Distinct removes names shared by several tests; the comparison is ordinal, and
                // names stored through AddTag are already lowercase.
                return tags.Distinct();
            });
            asyncTask.Start();
            return asyncTask;
        }

        /// <summary>
        /// Gets the user defined tags of the specified test.
        /// </summary>
        /// <param name="testId">Test Param</param>
        /// <returns>List of tag names</returns>
        public List<string> GetTagsForTest(Guid testId)
        {
            // Failures here are not caught, unlike the tag-changing methods; an unknown id gives
            // an empty list.
            var data = GetTestTagMappings().FirstOrDefault(td => td.Id == testId);
            if (data != null)
            {
                return data.Tags.Where(tag => tag.UserDefined).Select(tag => tag.Name).ToList();
            }
            return new List<string>();
        }

        /// <summary>
        /// Loads the specified test and converts it to an analysis test document.
        /// </summary>
        /// <param name="testId">The test id.</param>
        /// <returns>The test, or null when it is not found.</returns>
        public Task<ITest> GetTestAsync(Guid testId)
        {
            var asyncTask = new Task<ITest>(() =>
            {
                // An empty id or a missing document yields a null result rather than an exception.
                if (testId != Guid.Empty && ReferenceEquals(m_testDocCollection, null) == false)
                {
                    var filter = Builders<BsonDocument>.Filter.Eq("_id", testId);
                    var document = m_testDocCollection.Find(filter).FirstOrDefault();
                    if (document != null)
                    {
                        // Same GridFS merge as the export path: the downloaded Errors element
                        // takes the place of ErrorsId before the typed deserialization.
                        var errorId = document.GetValue("ErrorsId").AsObjectId;
                        var errors = BsonSerializer.Deserialize<BsonDocument>(m_gridFs.DownloadAsBytes(errorId));
                        document.Remove("ErrorsId");
                        document.AddRange(errors);
                        var doc = BsonSerializer.Deserialize<TestDocument>(document);
                        // ExtractTestDocument sets m_isTestIncomplete from this test's system
                        // tags, so the branch below must come after it.
                        var converted = ExtractTestDocument(doc);
                        if (!m_isTestIncomplete)
                        {
                            // Complete tests get a missing-data pass, and if that pass leaves a
                            // MissingData entry in the test parameters a note is appended to
                            // TestNotes. Incomplete tests skip it and get the incomplete-test note
                            // instead.
                            converted.TestDoc.PostProcessMissingData();
                            if (converted.TestDoc.Result.TestParameters.ContainsKey("MissingData"))
                            {
                                AddMissingDataNotes(converted);
                            }
                        }
                        else
                        {
                            AddIncompleteDataNotes(converted);
                        }
                        return converted;
                    }
                }
                return null;
            });
            asyncTask.Start();
            return asyncTask;
        }

        /// <summary>
        /// Gets the tags of every test in the repository.
        /// </summary>
        /// <returns>The test to tag mappings.</returns>
        public IList<TestTagMapper> GetTestTagMappings()
        {
            var mappings = new List<TestTagMapper>();
            // Deserializes every test in the collection on each call.
            var queryList = m_testDocCollection.AsQueryable();
            foreach (var query in queryList)
            {
                var bsonDoc = BsonSerializer.Deserialize<BsonDocument>(query);
                var mapper = new TestTagMapper();
                // _id must hold a Guid in standard form and every document must have a Tags array;
                // otherwise AsGuid or GetValue throws and the whole call fails.
                mapper.Id = bsonDoc.GetValue("_id").AsGuid;
                foreach (var tagValue in bsonDoc.GetValue("Tags").AsBsonArray)
                {
                    mapper.Tags.Add(BsonSerializer.Deserialize<Tag>(tagValue.AsBsonDocument));
                }
                mappings.Add(mapper);
            }
            return mappings;
        }

        /// <summary>
        /// Opens the test.
        /// </summary>
        /// <param name="filePath">The file path.</param>
        /// <param name="macRepo">The mac repo.</param>
        /// <returns>
        /// Never returns; opening a test from a file is not supported by this repository.
        /// </returns>
        public ITest OpenTest(string filePath, IMachineRepository macRepo)
        {
            throw new NotSupportedException();
        }

        /// <summary>
        /// Search through test using a keyword string on predefined data
        /// grid/list headers - this is a targeted search, e.g. for a test
        /// with a known serial code.
        /// </summary>
        /// <param name="searchString">The search string.</param>
        /// <returns>List of test headers</returns>
        public Task<IEnumerable<TestHeader>> QuickSearch(string searchString)
        {
            // Builds searchable headers from a full collection scan on every call and lets
            // QuickSearchAssistant filter them.
            var AsyncTask = new Task<IEnumerable<TestHeader>>(() =>
            {
                var headerList = GetAllSearchableHeaders();
                var quickSearchAssistant = new QuickSearchAssistant(searchString);
                return quickSearchAssistant.QuickSearch(headerList);
            });
            AsyncTask.Start();
            return AsyncTask;
        }


        /// <summary>
        /// Remove tag.
        /// </summary>
        /// <param name="testId">Test Param</param>
        /// <param name="tagName">Tag Param</param>
        /// <returns>If tagging is successful.</returns>
        public bool RemoveTag(Guid testId, string tagName)
        {
            try
            {
                var data = GetTestTagMappings().FirstOrDefault(td => td.Id == testId);
                var result = false;
                if (data != null)
                {
                    // User and system tags match alike, case-insensitively, so removing "deleted"
                    // by name also undoes a Delete. Each match is pulled by its own _id; result
                    // holds the last pull's outcome, which is true once any tag matched.
                    foreach (var tag in data.Tags.Where(t => t.Name.ToLower() == tagName.ToLower()))
                    {
                        result = RemoveTag(testId, tag);
                    }
                }
                return result;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        ///  Untag deletion of specified test.
        /// </summary>
        /// <param name="entity">test Id</param>
        /// <returns>If tagging successful.</returns>
        public bool Restore(Guid entity)
        {
            try
            {
                var data = GetTestTagMappings().FirstOrDefault(td => td.Id == entity);
                var result = false;
                const string deletedTagName = "deleted";
                if (data != null)
                {
                    // Only a system "deleted" tag counts; a user tag with that name stays. When
                    // none exists, RemoveTag receives null and returns false.
                    var deleteTag =
                        data.Tags.Where(t => !t.UserDefined && t.Name.ToLower() == deletedTagName.ToLower()).
                            FirstOrDefault();
                    result = RemoveTag(entity, deleteTag);
                }
                return result;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>
        /// Search through test using a search string and/or a list of tags.
        /// The search is carried out in an Asynchronous way to increase performance.
        /// </summary>
        /// <param name="query">The search query.</param>
        /// <returns>List of test headers</returns>
        public Task<IEnumerable<TestHeader>> SearchAsync(SearchQuery query)
        {
            // Same full header scan as QuickSearch, filtered by SearchAssistantForHeaders.
            var asyncTask = new Task<IEnumerable<TestHeader>>(() =>
            {
                var headerList = GetAllSearchableHeaders();
                var seachHeaderAssitant = new SearchAssistantForHeaders(query);
                return seachHeaderAssitant.Search(headerList);
            });
            asyncTask.Start();
            return asyncTask;
        }

        /// <summary>
        /// Updates the specified entity by its tag.
        /// </summary>
        /// <param name="uniqueId">The unique ID of the test</param>
        /// <param name="entityValue">The updated entity value.</param>
        /// <returns>
        /// If the Update process is successful or not
        /// </returns>
        public bool Update(object uniqueId, ITest entityValue)
        {
            try
            {
                // Only four fields are rewritten in place: notes, title, operator and machine
                // name. Readings, tags and the GridFS errors are not touched.
                FilterDefinition<BsonDocument> filter = Builders<BsonDocument>.Filter.Eq("_id", entityValue.Id);
                // Comments must contain TestNotes; otherwise the indexer throws and the method
                // returns false without writing anything.
                UpdateDefinition<BsonDocument> update = Builders<BsonDocument>.Update
                    .Set("TestInfo.TestNotes", entityValue.TestDoc.Comments["TestNotes"])
                    .Set("TestInfo.TestTitle", entityValue.TestDoc.Name)
                    .Set("TestInfo.Operator", entityValue.TestDoc.Result.Operator)
                    .Set("MachineDefinition.MachineName", entityValue.TestDoc.AxesUnderTest.Machine.Name);
                m_testDocCollection.UpdateOne(filter, update);
                return true;
            }
            catch
            {
                return false;
            }
        }
        #endregion Public Methods

        #region Private Methods

        /// <summary>
        /// Reads _id as a Guid; AsGuid throws if the stored _id holds another BSON type.
        /// </summary>
        private static Guid ExtractId(BsonDocument bson)
        {
            return bson.GetElement("_id").Value.AsGuid;
        }

        /// <summary>
        /// Builds one forward run. For each target index of the method it looks up this run's
        /// forward target, records its position, and for each channel takes the error whose channel
        /// name equals the channel's DisplayName and whose target matches. Runs are numbered from
        /// 1, so runIndex 0 becomes run 1.
        /// </summary>
        private void AddForwardRun(IDictionary<string, ChannelInfo> channels, ITestMethod method,
            IList<Error> errors, IList<Target> targets, IUnit targetUnit, List<ITestRun> runs, int runIndex)
        {
            var run = new TestRun(targetUnit);
            run.Number = runIndex + 1;
            var nominalTarget = new List<double>();
            var channelMeasurements = new Dictionary<string, List<ChannelReading>>();

            // Every channel gets its list up front, so a run that completes holds one reading per
            // target in each channel.
            foreach (var val in channels)
            {
                channelMeasurements.Add(val.Key, new List<ChannelReading>());
            }

            var approachDirection = Model.Constants.ApproachDirectionKind.Forward;
            try
            {
                for (int t = 0; t < method.TargetInfo.NumberOfTargets; t++)
                {
                    var foundTarget = GetTarget(targets, runIndex, t, 0);
                    // An incomplete test may lack a target, and its nominal position from the
                    // method stands in. For a complete test a missing target makes the dereference
                    // below throw, which the catch turns into the loading error.
                    if (foundTarget == null && m_isTestIncomplete)
                    {
                        nominalTarget.Add(method.TargetInfo.Targets[t].Quantity);
                    }
                    else
                    {
                        nominalTarget.Add(foundTarget.Value);
                    }

                    foreach (var ch in channels)
                    {
                        if (foundTarget != null)
                        {
                            var foundError =
                                errors.Where(e =>
                                    e.ChannelInformation.ChannelName == ch.Value.DisplayName &&
                                    (e.Target.ApproachDirection == foundTarget.ApproachDirection &&
                                     e.Target.RunIndex == foundTarget.RunIndex &&
                                     e.Target.TargetIndex == foundTarget.TargetIndex)).FirstOrDefault();
                            // A target with no matching error for this channel also throws here
                            // and ends in the same loading error.
                            var value = foundError.Value;
                            var valid = true;
                            // A missed trigger keeps its timestamp but becomes NaN and is marked
                            // invalid.
                            if (foundError.IsMissed)
                            {
                                //Flag the missed target
                                value = Double.NaN;
                                valid = false;
                            }

                            channelMeasurements[ch.Key].Add(new ChannelReading
                            {
                                Value = new Reading<Measurement>(new Measurement(value, ch.Value.Unit), valid),
                                TimeStamp = foundError.Timestamp
                            });
                        }
                        else
                        {
                            // This is an incomplete test and there is missing target data, so create NaN placeholders.
                            if (m_isTestIncomplete)
                            {
                                double value = Double.NaN;
                                bool valid = false;
                                channelMeasurements[ch.Key].Add(new ChannelReading
                                {
                                    Value = new Reading<Measurement>(new Measurement(value, ch.Value.Unit), valid),
                                    TimeStamp = default(DateTime)
                                });
                            }

                        }
                    }
                }
            }
            catch (Exception)
            {
                // Any lookup failure becomes an ArgumentException carrying the localized
                // file-loading text.
                throw new ArgumentException(
                    String.Format(m_stringService.GetString("ErrorFileLoading")));
            }

            run.ApproachDirection = approachDirection;
            // Nominal and actual targets are built from the same list, so both hold the found
            // positions.
            run.NominalTargets = new MeasurementCollection(nominalTarget, targetUnit);
            run.ActualTargets = new MeasurementCollection(nominalTarget, targetUnit);
            run.ChannelMeasurements = channelMeasurements;

            runs.Add(run);
        }

        /// <summary>
        /// Appends "Incomplete test" to TestNotes, joined by " ; ", unless it is already there:
        /// "Warm-up done" becomes "Warm-up done ; Incomplete test", while an empty or blank note
        /// becomes just "Incomplete test".
        /// </summary>
        private void AddIncompleteDataNotes(AnalysisTestDocument testDocument)
        {
            if (testDocument.TestDoc.Comments.ContainsKey("TestNotes"))
            {
                var existingNote = testDocument.TestDoc.Comments["TestNotes"].Trim();
                // The presence check keeps notes that already carry the text, for example after
                // Update wrote the note back, from being extended again.
                if (!testDocument.TestDoc.Comments["TestNotes"].Contains("Incomplete test"))
                {
                    if (!string.IsNullOrEmpty(existingNote))
                        existingNote += " ; ";

                    existingNote += "Incomplete test";
                    testDocument.TestDoc.Comments["TestNotes"] = existingNote;
                }
            }
            else
            {
                testDocument.TestDoc.Comments.Add("TestNotes", "Incomplete test");
            }
        }

        /// <summary>
        /// Builds one run of the ISO-10360 sequence with a single channel of linear errors. The
        /// sequence comes from GenerateIsoTargetSequence, and each position i is matched to forward
        /// target index i of this run.
        /// </summary>
        private void AddIso10360Run(ITestMethod method, TestDocument doc, IList<Target> targets, IUnit errorUnit,
            IUnit targetUnit, List<ITestRun> runs, int runIndex)
        {
            var errors = doc.Errors;

            // this may not be the nominal targets, could be the programmed targets
            var nominalTargets = GenerateIsoTargetSequence(method.TargetInfo);
            var run = new TestRun(targetUnit);
            run.Number = runIndex + 1;
            var channelReadings = new List<ChannelReading>();
            var actualTargets = new List<double>();
            var approachDirection = Model.Constants.ApproachDirectionKind.Forward;

            // For targets A, B, C, D the sequence is A, B, A, C, A, D, so target indexes 0 to 5
            // are looked up.
            var ISO10360TargetSequenceCount = nominalTargets.Count;
            for (int i = 0; i < ISO10360TargetSequenceCount;i++ )
            {
                var foundTarget = GetTarget(targets, runIndex, i, 0);
                // In an incomplete test a missing target takes its sequence position and a NaN
                // reading. In a complete test a missing target throws on the dereference below,
                // and no catch in this method converts it.
                if (foundTarget == null && m_isTestIncomplete)
                {
                    actualTargets.Add(nominalTargets[i].Quantity);
                    channelReadings.Add(new ChannelReading
                    {
                        Value = new Reading<Measurement>(new Measurement(Double.NaN, errorUnit), false),
                        TimeStamp = default(DateTime)
                    });
                }
                else
                {
                    actualTargets.Add(foundTarget.Value);
                    // Only errors on a linear channel count, so angular or straightness errors at
                    // the same target are ignored; the run index comes from the parameter.
                    var foundError =
                        errors.Where(
                            e =>
                                e.Target.ApproachDirection == foundTarget.ApproachDirection &&
                                e.Target.RunIndex == runIndex && e.Target.TargetIndex == foundTarget.TargetIndex &&
                                ChannelLibrary.IsLinearChannel(e.ChannelInformation.ChannelName))
                            .FirstOrDefault();

                    var errorValue = foundError.Value;
                    var valid = true;
                    // A stored double.MaxValue is treated as invalid data and becomes NaN; against
                    // MaxValue the Epsilon test amounts to an exact match.
                    if (Math.Abs(errorValue - double.MaxValue) < double.Epsilon)
                    {
                        // we have invalid data - NaN
                        errorValue = Double.NaN;
                        valid = false;
                    }

                    if (foundError.IsMissed)
                    {
                        //Flag the missed target
                        errorValue = Double.NaN;
                        valid = false;
                    }
                    channelReadings.Add(new ChannelReading
                    {
                        Value = new Reading<Measurement>(new Measurement(errorValue, errorUnit), valid),
                        TimeStamp = foundError.Timestamp
                    });
                }
            }

            run.ApproachDirection = approachDirection;
            run.NominalTargets = new MeasurementCollection(actualTargets, targetUnit);
            run.ActualTargets = new MeasurementCollection(actualTargets, targetUnit);
            // This key matches the single channel GetChannelInfo registers for ISO-10360 tests.
            run.ChannelMeasurements.Add("ISO-10360 data", channelReadings);
            runs.Add(run);
        }

        /// <summary>
        /// Adds the missing data notes.
        /// </summary>
        /// <param name="converted">The converted.</param>
        private void AddMissingDataNotes(ITest converted)
        {
            // The MissingData entry is unboxed to bool, so it must hold a bool; when it is false
            // no note is added.
            if ((bool)converted.TestDoc.Result.TestParameters["MissingData"])
            {
                if (converted.TestDoc.Comments.ContainsKey("TestNotes"))
                {
                    var existingNote = converted.TestDoc.Comments["TestNotes"].Trim();
                    // The localized missing-data text serves both as the marker checked here and
                    // as the appended note, joined with " ; " like the incomplete-test note.
                    if (!converted.TestDoc.Comments["TestNotes"].Contains(m_stringService.GetString("UI_MB_MissingDataPointsText")))
                    {
                        if (!string.IsNullOrEmpty(existingNote))
                            existingNote += " ; ";

                        existingNote += m_stringService.GetString("UI_MB_MissingDataPointsText");
                        converted.TestDoc.Comments["TestNotes"] = existingNote;
                    }
                }
                else
                {
                    converted.TestDoc.Comments.Add("TestNotes", m_stringService.GetString("UI_MB_MissingDataPointsText"));
                }
            }
        }

        /// <summary>
        /// Mirror of AddForwardRun for direction 1, the reverse approach, with the same lookups,
        /// NaN placeholders and loading error. The number is again runIndex + 1, so the two halves
        /// of a bidirectional run share one number.
        /// </summary>
        private void AddReverseRun(IDictionary<string, ChannelInfo> channels, ITestMethod method,
            IList<Error> errors, IList<Target> targets, IUnit targetUnit, List<ITestRun> runs, int run)
        {
            var tr = new TestRun(targetUnit);
            tr.Number = run + 1;

            var channelMeasurements = new Dictionary<string, List<ChannelReading>>();
            foreach (var val in channels)
            {
                channelMeasurements.Add(val.Key, new List<ChannelReading>());
            }

            var actualTargets = new List<double>();
            var approachDirection = Model.Constants.ApproachDirectionKind.Reverse;

            try
            {
                for (int t = 0; t < method.TargetInfo.NumberOfTargets; t++)
                {
                    // Direction 1 selects reverse targets; the target index t still counts from
                    // the method's first target.
                    var foundTarget = GetTarget(targets, run, t, 1);
                    if (foundTarget == null && m_isTestIncomplete)
                    {
                        actualTargets.Add(method.TargetInfo.Targets[t].Quantity);
                    }
                    else
                    {
                        actualTargets.Add(foundTarget.Value);
                    }

                    foreach (var ch in channels)
                    {
                        if (foundTarget != null)
                        {
                            var foundError =
                                errors.Where(
                                    e =>
                                        e.ChannelInformation.ChannelName == ch.Value.DisplayName &&
                                        (e.Target.ApproachDirection == foundTarget.ApproachDirection &&
                                         e.Target.RunIndex == foundTarget.RunIndex &&
                                         e.Target.TargetIndex == foundTarget.TargetIndex)).FirstOrDefault();

                            var value = foundError.Value;
                            var valid = true;
                            if (foundError.IsMissed)
                            {
                                //Flag the missed target
                                value = Double.NaN;
                                valid = false;
                            }
                            channelMeasurements[ch.Key].Add(new ChannelReading
                            {
                                Value = new Reading<Measurement>(new Measurement(value, ch.Value.Unit), valid),
                                TimeStamp = foundError.Timestamp
                            });
                        }
                        else
                        {
                            // This is an incomplete test and there is missing target data, so create NaN placeholders.
                            if (m_isTestIncomplete)
                            {
                                double value = Double.NaN;
                                bool valid = false;
                                channelMeasurements[ch.Key].Add(new ChannelReading
                                {
                                    Value = new Reading<Measurement>(new Measurement(value, ch.Value.Unit), valid),
                                    TimeStamp = default(DateTime)
                                });
                            }
                        }
                    }
                }
            }
            catch (Exception)
            {
                throw new ArgumentException(
                    String.Format(m_stringService.GetString("ErrorFileLoading")));
            }

            tr.ApproachDirection = approachDirection;
            tr.NominalTargets = new MeasurementCollection(actualTargets, targetUnit);
            tr.ActualTargets = new MeasurementCollection(actualTargets, targetUnit);
            tr.ChannelMeasurements = channelMeasurements;

            runs.Add(tr);
        }

        /// <summary>
        /// Decides which half of a bidirectional run comes first. Targets are sorted by run,
        /// direction and target index and appear once per error, so with one error per channel the
        /// entry at numberOfChannels is the first of the second target. With two channels and
        /// positions 0, 0, 100, the second target is higher and the forward run goes first; with
        /// 500, 500, 400, or with too few targets, it reports reversed.
        /// </summary>
        private bool AreTargetsReversed(IList<Target> targets, int numberOfChannels)
        {
            if (ReferenceEquals(targets, null) == false && targets.Count > numberOfChannels &&
                (targets[numberOfChannels].Value > targets[0].Value))
                return false;
            return true;
        }

        /// <summary>
        /// Removes earlier import tags: a tag counts when its lowercased name contains the import
        /// prefix, splits into exactly three words and ends in a date that parses as dd/MM/yyyy. A
        /// prefix followed by a date has three words; a user tag such as "imported on site x" has
        /// four and stays.
        /// </summary>
        private void CheckToSeeIfImportedTagExist(TestDocument document)
        {
            for (int i = 0; i < document.Tags.Count; i++)
            {
                if (document.Tags[i].Name.ToLower().Contains(importedString))
                {

                    char[] delimiters = { ' ', '\r', '\n' };
                 int arraySize =   document.Tags[i].Name.Split(delimiters,
                                          StringSplitOptions.RemoveEmptyEntries).Length;
                 // The last space-separated word is the date candidate.
                 string dateStringExisting = document.Tags[i].Name.Trim().Split(' ')
                                         .LastOrDefault().Trim();
                    try {        
                    if (arraySize == 3)
                    {
                        // A parse failure throws, is swallowed below, and leaves the tag in place.
                        DateTime.ParseExact(dateStringExisting, "dd/MM/yyyy", null);
                        document.Tags.RemoveAt(i);
                        // After a removal the scan restarts from the first tag, since the loop's
                        // increment turns -1 into 0 and the list has shifted.
                        i = -1;
                    }
                    }
                    catch (Exception) { }

                }
            }
        }

        /// <summary>
        /// All six keys are always present, with empty lists for sensors that never reported; only
        /// sensors with entries add a channel to testDoc.Channels.
        /// </summary>
        private IDictionary<string, List<ChannelReading>> ConvertEnvironmentLog(Persistence.Repositories.Mongo_1_0.Models.TestDocument test,
            CalibrationTestDocument testDoc)
        {
            return new Dictionary<string, List<ChannelReading>>
            {
                {"AirTemperature", PopulateAirTemperatureLog(test, testDoc)},
                {"AirPressure", PopulateAirPressureLog(test, testDoc)},
                {"AirHumidity", PopulateAirHumidityLog(test, testDoc)},
                {"MaterialTemperature1", PopulateMaterialTemperatureLog(test, testDoc, 1)},
                {"MaterialTemperature2", PopulateMaterialTemperatureLog(test, testDoc, 2)},
                {"MaterialTemperature3", PopulateMaterialTemperatureLog(test, testDoc, 3)}
            };
        }

        /// <summary>
        /// Name defaults to empty and serial to "-" when missing. Every axis of the stored machine
        /// is listed on MachineInfo as Linear, while AxesUnderTest.Axes receives only the axis
        /// named in the test method, if there is one.
        /// </summary>
        private void ConvertMachine(Persistence.Repositories.Mongo_1_0.Models.TestDocument test, CalibrationTestDocument document,
            string axisUnderTestName)
        {
            var machineName = String.Empty;
            var serialNumber = "-";
            if (ReferenceEquals(test.MachineDefinition, null) == false)
            {
                machineName = test.MachineDefinition.MachineName;
                if (!String.IsNullOrEmpty(test.MachineDefinition.SerialNumber))
                    serialNumber = test.MachineDefinition.SerialNumber;
            }     
            var machineInfo = new MachineInfo(machineName, serialNumber, "-");
            if ((ReferenceEquals(test.MachineDefinition, null) == false) &&
                (ReferenceEquals(test.MachineDefinition.Axes, null) == false))
            {
                foreach (var axis in test.MachineDefinition.Axes)
                {
                    machineInfo.Axes.Add(new MachineAxis { Name = axis.AxisName, Kind = "Linear" });
                }
            }
            document.AxesUnderTest = new MachineAxes()
            {
                Axes = new List<IMachineAxis>(),
                Machine = machineInfo
            };

            if (ReferenceEquals(test.TestMethod.AxisDefinition, null) == false)
                document.AxesUnderTest.Axes.Add(new MachineAxis
                {
                    Name = test.TestMethod.AxisDefinition.AxisName,
                    Kind = "Linear"
                });
        }

        /// <summary>
        /// Maps the stored mode string to a trigger object: "TPin", "PositionBased" and "TimeBased"
        /// match exactly and case-sensitively, any other string gives a manual trigger, and missing
        /// settings give null.
        /// </summary>
        private ITriggerMethod ConvertTriggerMethod(TestDocument doc)
        {
            ITriggerMethod triggerMethod = null;

            if (doc.TestMethod.TriggerSettings == null) return triggerMethod;
            if (doc.TestMethod.TriggerSettings.TriggerMode == "TPin")
            {
                triggerMethod = new TpinTriggerMethod();
            }
            else if (doc.TestMethod.TriggerSettings.TriggerMode == "PositionBased")
            {
                var dwell = new Measurement(doc.TestMethod.TriggerSettings.TriggerDwell, m_seconds);
                // Distance and stability take m_targetUnit as GenerateTargets left it, so for a
                // test with pseudo-targets they carry the position-number unit rather than metres.
                var distance = new Measurement(doc.TestMethod.TriggerSettings.TriggerWidth, m_targetUnit);
                var stability =
                    new Measurement(
                        doc.TestMethod.TriggerSettings.TriggerStability,
                        m_targetUnit);
                triggerMethod = new PositionalTriggerMethod(dwell, distance, stability);
            }
            else if (doc.TestMethod.TriggerSettings.TriggerMode == "TimeBased")
            {
                triggerMethod = new PeriodicTriggerMethod(new Measurement(
                    doc.TestMethod.TriggerSettings.TriggerPeriod, m_seconds));
            }
            else
            {
                triggerMethod = new ManualTriggerMethod();
            }

            return triggerMethod;
        }

        /// <summary>
        /// Turns the decoded channel map into measurement channels, checking the keys in a fixed
        /// order: ATA linear, ARA, ARC and ARB angular, ATB and ATC straightness; other decoded
        /// keys are dropped. Each unit is found by the stored unit name within the length or angle
        /// type, and DisplayName keeps the stored channel name, which the run builders match errors
        /// against.
        /// </summary>
        private IDictionary<string, ChannelInfo> CreateMeasurementChannels(
            IEnumerable<ChannelInformation> channelInfo)
        {
            var channels = DecodeChannelNames(channelInfo);
            var result = new Dictionary<string, ChannelInfo>();
            if (channels.ContainsKey("ATA"))
            {
                var errorUnit = m_unitService.FindUnit(channels["ATA"].Unit, "UT_LENGTH");
                var ch = new ChannelInfo("ATA", "Linear", errorUnit);
                ch.DisplayName = channels[ch.Name].ChannelName;
                result.Add(ch.Name, ch);
            }

            if (channels.ContainsKey("ARA"))
            {
                var errorUnit = m_unitService.FindUnit(channels["ARA"].Unit, "UT_ANGLE");
                var ch = new ChannelInfo("ARA", "Angular", errorUnit);
                ch.DisplayName = channels[ch.Name].ChannelName;
                result.Add(ch.Name, ch);
            }

            if (channels.ContainsKey("ARC"))
            {
                var errorUnit = m_unitService.FindUnit(channels["ARC"].Unit, "UT_ANGLE");
                var ch = new ChannelInfo("ARC", "Angular", errorUnit);
                ch.DisplayName = channels[ch.Name].ChannelName;
                result.Add(ch.Name, ch);
            }

            if (channels.ContainsKey("ARB"))
            {
                var errorUnit = m_unitService.FindUnit(channels["ARB"].Unit, "UT_ANGLE");
                var ch = new ChannelInfo("ARB", "Angular", errorUnit);
                ch.DisplayName = channels[ch.Name].ChannelName;
                result.Add(ch.Name, ch);
            }

            if (channels.ContainsKey("ATB"))
            {
                var errorUnit = m_unitService.FindUnit(channels["ATB"].Unit, "UT_LENGTH");
                var ch = new ChannelInfo("ATB", "Straightness", errorUnit);
                ch.DisplayName = channels[ch.Name].ChannelName;
                result.Add(ch.Name, ch);
            }

            if (channels.ContainsKey("ATC"))
            {
                var errorUnit = m_unitService.FindUnit(channels["ATC"].Unit, "UT_LENGTH");
                var ch = new ChannelInfo("ATC", "Straightness", errorUnit);
                ch.DisplayName = channels[ch.Name].ChannelName;
                result.Add(ch.Name, ch);
            }
            return result;
        }

        /// <summary>
        /// Rewrites each three-character name into a key: every occurrence of its first character
        /// becomes 'A', then every occurrence of its last character becomes 'B', and a key already
        /// taken has its last character turned into 'C'. Traced: "XTX" gives "ATA" because the last
        /// character was already replaced, "XRY" gives "ARB", and a second name decoding to "ARB"
        /// becomes "ARC". A third such name makes Add throw; names of other lengths are skipped.
        /// </summary>
        private IDictionary<string, ChannelInformation> DecodeChannelNames(
            IEnumerable<ChannelInformation> channelInfo)
        {
            var result = new Dictionary<string, ChannelInformation>();
            foreach (var info in channelInfo)
            {
                var ourName = info.ChannelName.Trim();
                if (ourName.Length == 3)
                {
                    var name = ourName.Replace(ourName.First(), 'A');
                    name = name.Replace(ourName.Last(), 'B');
                    if (result.ContainsKey(name))
                        name = name.Replace(name.Last(), 'C');
                    result.Add(name, info);
                }
            }
            return result;
        }

        /// <summary>
        /// Order matters here. GenerateTargets sets m_targets, m_targetUnit and PseudoTargetsAdded,
        /// which GetTestMethod reads; m_isTestIncomplete is set before PopulateDeviations uses it;
        /// and GetChannelInfo runs before ConvertEnvironmentLog because its non-ISO branch replaces
        /// the Channels dictionary that the environment channels are added to.
        /// </summary>
        private AnalysisTestDocument ExtractTestDocument(TestDocument doc)
        {
            // extract info from the Test Document
            m_targetUnit = m_unitService.FindUnit("metres", "UT_LENGTH");
            // A local copy of the metre unit taken before GenerateTargets may switch m_targetUnit,
            // so SingleTargetPosition below is still expressed in metres.
            var targetUnit = m_targetUnit;
            m_targets = GenerateTargets(doc, ref m_targetUnit);
            var analysisTestDocument = new AnalysisTestDocument();
            var testDoc = new CalibrationTestDocument();

            testDoc.Id = doc.Id;
            testDoc.Date = doc.StartDate;
            testDoc.Name = doc.TestInfo.TestTitle;
            if (string.IsNullOrEmpty(doc.TestInfo.TestTitle))
            {
                // Untitled tests are named "- " followed by the start time in yyyy-MM-dd HH_mm_ss
                // form; ExtractTestHeader builds the same name, so the list and the loaded test
                // agree.
                testDoc.Name = "- " + doc.StartDate.ToString("yyyy-MM-dd HH_mm_ss");
            }
            testDoc.SoftwareRecord = new SoftwareRecord("Meltazo plc", doc.SoftwareRecord.Name,
                doc.SoftwareRecord.Version);
            testDoc.Method = GetTestMethod(doc);

            var systemTags = doc.Tags.Where(t => !t.UserDefined).Select(t => t.Name);
            if (!ReferenceEquals(systemTags, null))
            {
                testDoc.SystemTags = new List<string>(systemTags);
            }
            // Exact, case-sensitive match on the system tag "Incomplete".
            m_isTestIncomplete = systemTags.Any(c => c.Equals("Incomplete"));

            // Marks the target info when the targets were renumbered as pseudo-targets.
            if (PseudoTargetsAdded)
                testDoc.Method.TargetInfo.ContainsPseudoTargets = true;

            //First comments
            testDoc.Comments = new Dictionary<string, string>();
            testDoc.Comments.Add("TestNotes", doc.TestInfo.TestNotes);

            // Get Channel Info
            GetChannelInfo(testDoc, doc);

            // Get Readings + environment data
            var result = new TestResult();

            // m_targets is turned into a list because GetTarget indexes into it.
            var runs = PopulateDeviations(testDoc.Channels, testDoc.Method, doc,
                m_targets.ToList(), m_errorUnit, m_targetUnit);

            // populate whatever remains
            result.Runs = runs;
            result.Equipment = PopulateEquipment(doc);
            result.Operator = doc.TestInfo.Operator;
            result.TestParameters = new Dictionary<string, object>();

            // SingleTargetPosition is the common position of the original targets, recorded before
            // they were renumbered.
            if (PseudoTargetsAdded)
                result.TestParameters.Add("SingleTargetPosition",
                    new Measurement(SingleTargetPosition, targetUnit));
            // The expansion coefficient is always recorded, in ppm per degree Celsius; a fixed
            // material temperature is added only when the method uses one.
            var coeffExpansionUnit = m_unitService.FindUnit("ppm_per_degrees_C", "UT_EXPANSION_COEFF");
            result.TestParameters.Add("CoeffOfExpansion",
                new Measurement(doc.TestMethod.MaterialExpansionCoefficient, coeffExpansionUnit));

            if (doc.TestMethod.IsMaterialTemperatureFixed)
            {
                var unit = m_unitService.FindUnit("Celsius", "UT_TEMPERATURE");
                result.TestParameters.Add("FixedMaterialTemperature",
                    new Measurement(doc.TestMethod.FixedMaterialTemperature, unit));
            }

            // Environment channels are added to testDoc.Channels here, after GetChannelInfo has
            // set that dictionary.
            result.EnvironmentalLog = ConvertEnvironmentLog(doc, testDoc);
            // The document receives a clone of the assembled result rather than the instance built
            // here.
            var tryClone = result.Clone();
            result = tryClone as TestResult;
            testDoc.Result = result;

            // User-defined tags become Tags and system tags SystemTags, the same split
            // GetTagsForTest and GetAllTagsAsync use.
            var userTags = doc.Tags.Where(t => t.UserDefined).Select(t => t.Name);
            if (!ReferenceEquals(userTags, null))
            {
                testDoc.Tags = new List<string>(userTags);
            }

            analysisTestDocument.TestDoc = testDoc;
            analysisTestDocument.Id = testDoc.Id;

            return analysisTestDocument;
        }

        /// <summary>
        /// Fills a header from a stored test without its errors. Machine name and serial fall back
        /// to "-", and NumberOfTargets counts the stored method targets, not pseudo-targets a full
        /// load may create.
        /// </summary>
        private void ExtractTestHeader(TestDocument doc, TestHeader header)
        {
            //Change to ID as Name is not a unique ID.
            header.Id = doc.Id;
            string AxisUnderTest = "";
            //Incase if there is no name.
            var testTitle = doc.TestInfo.TestTitle;
            if (string.IsNullOrWhiteSpace(testTitle))
            {
                testTitle = "- " + doc.StartDate.ToString("yyyy-MM-dd HH_mm_ss");
            }
            header.Name = testTitle;
            header.MachineName = GetValidString(doc.MachineDefinition.MachineName);
            header.MachineSerial = GetValidString(doc.MachineDefinition.SerialNumber);
            AxisUnderTest = doc.TestMethod.AxisDefinition.AxisName;
            header.AxisUnderTest = AxisUnderTest;
            header.IsBidirectional = doc.TestMethod.IsBidirectional;
            header.NumberOfRuns = doc.TestMethod.NumberOfRuns;
            header.NumberOfTargets = doc.TestMethod.Targets.Count;
            header.Date = doc.StartDate;
            
            // the following should come from the channel information
            if (doc.TestMethod.TargetSequenceKind == "ISO-10360")
            {
                // Renames the first channel only on this deserialized copy, so the header lists
                // the same "ISO-10360 data" channel a full load creates; the stored document is
                // unchanged.
                doc.ChannelInformation[0].ChannelName = "ISO-10360 data";
            }
            // A deferred Select over the document's channel list.
            header.Channels =
                doc.ChannelInformation.Select(c => c.ChannelName);
            header.Operator = doc.TestInfo.Operator;
            var userTags = doc.Tags.Where(t => t.UserDefined).Select(t => t.Name);
            if (!ReferenceEquals(userTags, null))
            {
                header.Tags = new List<string>(userTags);
            }
            var systemTags = doc.Tags.Where(t => !t.UserDefined).Select(t => t.Name);
            if (!ReferenceEquals(systemTags, null))
            {
                header.SystemTags = new List<string>(systemTags);
            }
        }

        /// <summary>
        /// Builds the ISO-10360 order: the first target, then each middle target followed by a
        /// return to the first, then the last target. A, B, C, D give A, B, A, C, A, D, so n
        /// targets give 2n-2 entries for n of at least 2; a single target gives A, A and none gives
        /// an empty list.
        /// </summary>
        private List<Measurement> GenerateIsoTargetSequence(TargetInfo targetInfo)
        {
            List<Measurement> targetSequence = new List<Measurement>();
            if (targetInfo.NumberOfTargets > 0)
            {
                // generate the ISO-10360 calibration sequence on the fly
                var firstTarget = targetInfo.Targets.First();
                targetSequence.Add(firstTarget);
                for (int i = 1; i < targetInfo.NumberOfTargets - 1; i++)
                {
                    targetSequence.Add(targetInfo.Targets[i]);
                    targetSequence.Add(firstTarget);
                }
                targetSequence.Add(targetInfo.Targets[targetInfo.NumberOfTargets - 1]);
            }
            return targetSequence;
        }

        /// <summary>
        /// Detects tests whose nominal targets all sit at the position of the first measured
        /// target. All measured targets are then renumbered 1, 2, 3 and so on in sorted order,
        /// across every run and direction, and the shared position is kept in SingleTargetPosition.
        /// </summary>
        private IEnumerable<Target> GeneratePseudoTargets(IEnumerable<Target> actualTargets,
            IList<NominalTarget> nominalTargets)
        {
            // A LINQ query is not an IList, so it is materialized here; the Target objects are
            // those inside the test's errors, so renumbering changes those errors' targets too.
            var actualTargetsAsList = (actualTargets as IList<Target> ?? actualTargets.ToList());
            if (actualTargetsAsList.Any())
            {
                var targetPositionToMatch = actualTargetsAsList.First().Value;
                bool foundMatches = true;
                foreach (NominalTarget nt in nominalTargets)
                {
                    // The comparison is effectively exact; with no nominal targets the loop never
                    // runs and the test counts as single-position.
                    if (Math.Abs(targetPositionToMatch - nt.Value) > Double.Epsilon)
                    {
                        foundMatches = false;
                        break;
                    }
                }

                if (foundMatches)
                {
                    PseudoTargetsAdded = true;
                    //Magic to make all the target values to 1, we don't know the target spacing here.
                    var count = 1;
                    SingleTargetPosition = actualTargetsAsList[0].Value;
                    // For two forward runs of three entries all at 250, the six sorted entries
                    // become 1 to 6 and SingleTargetPosition is 250.
                    for (var k = 0; k < actualTargetsAsList.Count(); k++)
                    {
                        actualTargetsAsList[k].Value = count;
                        count++;
                    }
                }
                else
                {
                    // PseudoTargetsAdded is set or cleared only when there are measured targets,
                    // so a test without any keeps the value left by the previous load.
                    PseudoTargetsAdded = false;
                }
            }
            // return it the IEnumerable<Target> that it now is
            return actualTargetsAsList;
        }

        /// <summary>
        /// UTF-8 bytes of the string in a new MemoryStream positioned at its start, read back
        /// through a StreamReader by ImportSetOfTests.
        /// </summary>
        private Stream GenerateStreamFromString(string s)
        {
            return new MemoryStream(UTF8Encoding.UTF8.GetBytes(s));
        }

        /// <summary>
        /// Yields one Target per stored error, so a target measured on several channels appears
        /// once per channel, grouped by run, then direction, then target index.
        /// </summary>
        private IEnumerable<Target> GenerateTargets(TestDocument test, ref IUnit targetUnit)
        {
            // note no indexed sorting support in mongo at 2.6.4, so pull the data & order in the client
            var targetData = from e in test.Errors
                             orderby e.Target.RunIndex, e.Target.ApproachDirection, e.Target.TargetIndex
                             select e.Target;

            // there are few tests that contain targets w/o associated error messages, so gen. those too.
            var actualTargets = GeneratePseudoTargets(targetData, test.TestMethod.Targets);

            // Set correct default unit for pseudo targets. human-xl80 does not export unit data for test method,
            // so given test targets an unit, when we find a mix of defined & undefined units in target data
            if (PseudoTargetsAdded)
                targetUnit = m_unitService.FindUnit("Target_Position_Number", "UT_POSITION");

            return actualTargets;
        }

        /// <summary>
        /// Same scan as GetAllHeadersAsync, but synchronous, loading the whole collection first and
        /// adding the searchable fields; the first failing document ends the scan and the headers
        /// read so far are returned.
        /// </summary>
        private IList<TestHeader> GetAllSearchableHeaders()
        {
            var headers = new List<TestHeader>();
            try
            {
                var queryList = m_testDocCollection.AsQueryable<BsonDocument>().ToList();
                foreach (var query in queryList)
                {
                    var BsonDoc = BsonSerializer.Deserialize<BsonDocument>(query);
                    var td = BsonSerializer.Deserialize<TestDocument>(BsonDoc);
                    var header = new SearchableTestHeader();
                    ExtractTestHeader(td, header);
                    PopulateSearchableHeader(td, header);
                    if (header.SystemTags.FirstOrDefault(c => c.Equals("TestMethod")) == null)
                    {
                        headers.Add(header);
                    }
                }
            }
            catch (Exception)
            {
                // return the headers read so far
            }
            return headers;
        }

        /// <summary>
        /// Takes the first character of the first channel name when the trimmed name has three
        /// characters, otherwise "-".
        /// </summary>
        private string GetAxisUnderTestFromChannelName(IEnumerable<ChannelInformation> channels)
        {
            var axisUnderTest = "-";
       
            if (channels.Count() > 0)
            {
                var cs = channels.ElementAt(0);
                if (cs.ChannelName.Trim().Count() == 3)
                 axisUnderTest = cs.ChannelName[0].ToString();
            }
            return axisUnderTest;
            
        }

        /// <summary>
        /// ISO-10360 tests get one synthetic metre channel added to the existing Channels; other
        /// tests have Channels replaced by the decoded measurement channels. Both paths then
        /// describe the machine.
        /// </summary>
        private void GetChannelInfo(CalibrationTestDocument calibrationTestDoc, TestDocument doc)
        {
            // Get the Axis unit as a part of the Channel Unit
            var ChannelAxisUnderTestName = string.Empty;
            // Both sequence kind and target type must be ISO, the same test PopulateDeviations
            // uses to pick the ISO run builder, so channels and runs agree.
            if (calibrationTestDoc.Method.TargetInfo.TargetSequenceKind == TargetSequenceKind.ISO10360 &&
                calibrationTestDoc.Method.TargetInfo.TargetType == "ISO-10360")
            {
                var iso10360Channel = new ChannelInfo("ISO-10360 data",
                    "ISO-10360 data", m_errorUnit)
                {
                    DisplayName = "ISO-10360 data"
                };
                calibrationTestDoc.Channels.Add("ISO-10360 data", iso10360Channel);
            }
            else
            {
                List<ChannelInformation> channelInfo = doc.ChannelInformation;
                calibrationTestDoc.Channels = CreateMeasurementChannels(channelInfo);
                ChannelAxisUnderTestName = GetAxisUnderTestFromChannelName(channelInfo); 

                // Six channels mean six-degrees-of-freedom mode, overriding the stored measurement
                // mode. PopulateSearchableHeader applies the same rule.
                if (channelInfo.Count == 6)
                    calibrationTestDoc.Method.MeasurementMode = MeasurementModes.SixDoF;
            }           
            ConvertMachine(doc, calibrationTestDoc, ChannelAxisUnderTestName);
        }

        /// <summary>
        /// Linear search for the first target with this run index, target index and direction,
        /// where the run builders pass 0 for forward and 1 for reverse; returns null when none
        /// matches. Each run builder calls it once per target, so the cost grows with targets times
        /// targets.
        /// </summary>
        private Target GetTarget(IList<Target> targets, int run, int t, int direction)
        {
            for (var i = 0; i < targets.Count; i++)
            {
                var matchesRun = targets[i].RunIndex == run;
                var matchesTarget = targets[i].TargetIndex == t;
                var matchesDirection = ((int)targets[i].ApproachDirection == direction);
                if (matchesRun && matchesTarget && matchesDirection)
                    return targets[i];
            }
            return null;
        }

        private string GetTemporaryDirectory()
        {
            // A random name under the system temp path, created at once; the caller is responsible
            // for deleting it.
            var tempDirectory = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(tempDirectory);

            return tempDirectory;
        }

        private ITestMethod GetTestMethod(TestDocument doc)
        {
            var method = new Model.Test.TestMethod();
            
            // Pseudo-target tests take their positions from run 0's forward targets, which by now
            // hold the renumbered values, ordered by Order; other tests take the stored method
            // targets. Both use m_targetUnit, which in the first case is the position-number unit.
            if (PseudoTargetsAdded)
            {
                var pseudoTargets =
                    m_targets.Where(
                        t =>
                            t.RunIndex == 0 &&
                            t.ApproachDirection == Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models.ApproachDirectionKind.Forward)
                        .OrderBy(t => t.Order)
                        .Select(t => t.Value);
                method.TargetInfo = new TargetInfo(pseudoTargets, m_targetUnit);
            }
            else
            {
                var pseudoTargets = doc.TestMethod.Targets.OrderBy(t => t.Order).Select(t => t.Value);
                method.TargetInfo = new TargetInfo(pseudoTargets, m_targetUnit);
            }

            method.TargetInfo.NumberOfRuns = doc.TestMethod.NumberOfRuns;
            method.TargetInfo.IsBidirectional = doc.TestMethod.IsBidirectional;
            method.AveragingPeriod = new Measurement(doc.TestMethod.AveragingPeriod, m_seconds);
            method.TriggerMethod = ConvertTriggerMethod(doc);
            
            TargetSequenceKind tsKind = TargetSequenceKind.ISO10360;

            // On a failed parse TryParse sets tsKind to the enum's zero value rather than keeping
            // the initializer; the hyphenated "ISO-10360" spelling cannot parse and is handled by
            // the case-insensitive check below.
            Enum.TryParse(doc.TestMethod.TargetSequenceKind.Trim(), out tsKind);
            method.TargetInfo.TargetSequenceKind = tsKind;

            if (doc.TestMethod.TargetSequenceKind.Equals("ISO-10360",StringComparison.InvariantCultureIgnoreCase))
            {
                method.TargetInfo.TargetSequenceKind = TargetSequenceKind.ISO10360;
                method.TargetInfo.TargetType = "ISO-10360";
            }

            // Stored as a number and cast directly; GetChannelInfo later overrides it to SixDoF
            // when there are six channels.
            method.MeasurementMode = (MeasurementModes)doc.TestMethod.MeasurementMode;
            
            return method;
        }

        private string GetValidString(string input)
        {
            if (string.IsNullOrEmpty(input))
                return "-";

            return input;
        }

        /// <summary>
        /// Returns true when at least one forward target exists; PopulateLinearReadings then builds
        /// forward runs for a unidirectional test, and reverse runs otherwise.
        /// </summary>
        private Boolean IsTestContainingOnlyFwRuns(IList<Target> targets)
        {
            var ftargets =
                targets.Where(
                    t => t.ApproachDirection == Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models.ApproachDirectionKind.Forward);
             if (ReferenceEquals(ftargets, null)|| (ftargets.Count() == 0))
             {
                 return false;
             }
            return true;
        }

        /// <summary>
        /// Case-sensitive suffix check; null or blank paths count as test files.
        /// </summary>
        private bool IsVersionFile(string filePath)
        {
            return !string.IsNullOrWhiteSpace(filePath) && filePath.EndsWith(".version");
        }

        /// <summary>
        /// Merges the imported test's machine into the Machines collection. A machine is matched by
        /// exact name and serial. If none matches and no machine has the same id, the definition is
        /// inserted with a Version field; if one matches, its axes are merged with the incoming
        /// ones and the test's MachineDefinition becomes the merged machine, taking the stored id.
        /// </summary>
        private void LinkMachine(TestDocument document)
        {
            var filterMachine =
                Builders<BsonDocument>.Filter.Eq("MachineName", document.MachineDefinition.MachineName) &
                Builders<BsonDocument>.Filter.Eq("SerialNumber", document.MachineDefinition.SerialNumber);
            var machine = m_machineCollection.Find(filterMachine).FirstOrDefault();

            if (machine == null)
            {
                // insert new machine
                var bson = document.MachineDefinition.ToBsonDocument();
                bson.Add("Version", MachineVersion);

                // because we cannot CAST the passed in MachineDefinition as a document
                var filter = Builders<BsonDocument>.Filter.Eq("_id", document.MachineDefinition.Id);
                machine = m_machineCollection.Find(filter).FirstOrDefault();
                // A machine with the same id but another name or serial is left as stored, and
                // nothing is inserted.
                if (machine == null)
                {
                    m_machineCollection.InsertOne(bson);
                    // Reads back the _id of the inserted BSON so the test document refers to the
                    // stored machine.
                    document.MachineDefinition.Id = ExtractId(bson);
                }
            }
            else
            {
                // add the version to the document, there is no version on mac docs in v1.0 so add it here
                BsonElement ve = new BsonElement();
                // Version is set on this in-memory copy before it is deserialized; the stored
                // document receives it from the second update below.
                if (machine.TryGetElement("Version", out ve) == false)
                    machine.Add("Version", MachineVersion);
                else
                    machine["Version"] = MachineVersion;

                // we need to determine if it's new & if so, add it to the Axes array
                // but ONLY if there isn't one with the AxisDefinition Name already there,
                // if there is, we need to swap it for the incoming one.

                // we do this by overwriting the old Axes array with a new one consisting
                // of the existing, unchanged axes, and the the incoming axes (overwrite existing name)
                MachineDefinition md = BsonSerializer.Deserialize<MachineDefinition>(machine);
                foreach (var axis in document.MachineDefinition.Axes)
                {
                    // look for existing axis
                    var ax = md.Axes.FirstOrDefault(x => x.AxisName == axis.AxisName);
                    if (ax == null)
                        md.Axes.Add(axis);
                    else
                        md.Axes[md.Axes.IndexOf(ax)] = axis;
                }
                
                // update the document in the collection
                var filter = Builders<BsonDocument>.Filter.Eq("_id", md.Id);
                // Axes and Version go out as two single-field updates on the stored machine's id.
                var update = Builders<BsonDocument>.Update.Set("Axes", md.Axes);
                m_machineCollection.UpdateOne(filter, update);

                var update2 = Builders<BsonDocument>.Update.Set("Version", MachineVersion);
                m_machineCollection.UpdateOne(filter, update2);
                
                // sync back the POCO
                document.MachineDefinition = md;
            }
        }

        /// <summary>
        /// AirHumidity readings sorted by time; the channel is registered only when there is at
        /// least one reading, and each reading keeps the stored sensor status cast to SensorStatus.
        /// </summary>
        private List<ChannelReading> PopulateAirHumidityLog(Persistence.Repositories.Mongo_1_0.Models.TestDocument test,
            CalibrationTestDocument testDoc)
        {
            var entries =
                test.EnvironmentalLog.Where(entry => entry.SensorName == "AirHumidity")
                    .OrderBy(entry => entry.Timestamp);

            var unit = m_unitService.FindUnit("RelativeHumidity", "UT_HUMIDITY");

            var result = new List<ChannelReading>();
            if (entries.Count() > 0)
            {
                testDoc.Channels.Add("AirHumidity",
                    new ChannelInfo("AirHumidity", "Env", unit)
                    {
                        DisplayName = "AirHumidity",
                        EquipmentItemName = "Humidity sensor"
                    });
                foreach (var entry in entries)
                {
                    result.Add(new ChannelReading
                    {
                        TimeStamp = entry.Timestamp,
                        Value = new Reading<Measurement>(new Measurement(entry.Value, unit)),
                        Status = (SensorStatus)entry.Status
                    });
                }
            }
            return result;
        }

        private List<ChannelReading> PopulateAirPressureLog(Persistence.Repositories.Mongo_1_0.Models.TestDocument test,
            CalibrationTestDocument testDoc)
        {
            var entries =
                test.EnvironmentalLog.Where(entry => entry.SensorName == "AirPressure")
                    .OrderBy(entry => entry.Timestamp);
            var unit1 = m_unitService.FindUnit("Pascal", "UT_PRESSURE");
            var unit2 = m_unitService.FindUnit("KiloPascal", "UT_PRESSURE");

            var result = new List<ChannelReading>();
            if (entries.Count() > 0)
            {
                testDoc.Channels.Add("AirPressure",
                    new ChannelInfo("AirPressure", "Env", unit2)
                    {
                        DisplayName = "AirPressure",
                        EquipmentItemName = "Pressure sensor"
                    });
                foreach (var entry in entries)
                {
                    // Stored pressure is read as pascals and converted, so 101325 becomes 101.325
                    // kPa, matching the channel's kilopascal unit.
                    var m = new Measurement(entry.Value, unit1);
                    result.Add(new ChannelReading
                    {
                        TimeStamp = entry.Timestamp,
                        Value = new Reading<Measurement>(m.ToUnit(unit2)),
                        Status = (SensorStatus)entry.Status
                    });
                }
            }
            return result;
        }

        /// <summary>
        /// Celsius readings from the AirTemperature sensor sorted by time; the channel is
        /// registered only when readings exist.
        /// </summary>
        private List<ChannelReading> PopulateAirTemperatureLog(Persistence.Repositories.Mongo_1_0.Models.TestDocument test,
            CalibrationTestDocument testDoc)
        {
            var entries =
                test.EnvironmentalLog.Where(entry => entry.SensorName == "AirTemperature")
                    .OrderBy(entry => entry.Timestamp);
            var unit = m_unitService.FindUnit("Celsius", "UT_TEMPERATURE");

            var result = new List<ChannelReading>();
            if (entries.Count() > 0)
            {
                testDoc.Channels.Add("AirTemperature",
                    new ChannelInfo("AirTemperature", "Env", unit)
                    {
                        DisplayName = "AirTemperature",
                        EquipmentItemName = "Temperature sensor"
                    });
                foreach (var entry in entries)
                {
                    result.Add(new ChannelReading
                    {
                        TimeStamp = entry.Timestamp,
                        Value = new Reading<Measurement>(new Measurement(entry.Value, unit)),
                        Status = (SensorStatus)entry.Status
                    });
                }
            }
            return result;
        }

        // in the event there is data missing from channel info collection, construct analysis previewers with what is available
        // unlike XML readers, this is silent
        private void PopulateChannelInfoFromErrors(TestDocument document)
        {
            // Keeps the first instance of each channel in error order, with
            // ChannelInformation.Comparer deciding equality.
            var channelInfo = document.Errors.Select(d => d.ChannelInformation).Distinct(new ChannelInformation.Comparer()).ToList();
            document.ChannelInformation = channelInfo;
        }

        /// <summary>
        /// ISO-10360 runs are built only when both sequence kind and target type say ISO; otherwise
        /// the per-channel linear runs are built.
        /// </summary>
        private List<ITestRun> PopulateDeviations(IDictionary<string, ChannelInfo> channels, ITestMethod method, TestDocument doc, IList<Target> targets, IUnit errorUnit, IUnit targetUnit)
        {
            if ((method.TargetInfo.TargetSequenceKind == TargetSequenceKind.ISO10360) &&
                (method.TargetInfo.TargetType == "ISO-10360"))
            {
                return PopulateIso10360Readings(method, doc, targets, errorUnit, targetUnit);
            }
            else
            {
                return PopulateLinearReadings(channels, method, doc.Errors, targets, targetUnit);
            }
        }

        /// <summary>
        /// Blank manufacturer, product or serial becomes "-", other values are trimmed, and the
        /// calibration record is attached only when present. The product text also names the
        /// equipment item.
        /// </summary>
        private List<Model.Library.EquipmentItem> PopulateEquipment(TestDocument test)
        {
            DeviceInfoProvider deviceInfo = null;
            var equipmentList = new List<Model.Library.EquipmentItem>();
            foreach (var item in test.EquipmentList)
            {
                var manufacturer = string.IsNullOrEmpty(item.DeviceInfo.Manufacturer) ? "-" : item.DeviceInfo.Manufacturer.Trim();
                var product = string.IsNullOrEmpty(item.DeviceInfo.Product) ? "-" : item.DeviceInfo.Product.Trim();
                var serialNumber = string.IsNullOrEmpty(item.DeviceInfo.SerialNumber) ? "-" : item.DeviceInfo.SerialNumber.Trim();
                var di = new DeviceInfo(manufacturer, product, serialNumber);

                if (ReferenceEquals(item.CalibrationInfo, null) == false)
                {
                    var tempDate = item.CalibrationInfo.CalibrationDate;
                    var info = new CalibrationInfo(tempDate,
                        item.CalibrationInfo.CalibrationOrg, item.CalibrationInfo.CertificateNumber);
                    deviceInfo = new DeviceInfoProvider(di, info);
                }
                else
                {
                    deviceInfo = new DeviceInfoProvider(di);
                }

                var ei = new Model.Library.EquipmentItem(product, deviceInfo);
                equipmentList.Add(ei);
            }
            return equipmentList;
        }

        /// <summary>
        /// One ISO-10360 run per configured run.
        /// </summary>
        private List<ITestRun> PopulateIso10360Readings(ITestMethod method, TestDocument doc, IList<Target> targets, IUnit errorUnit, IUnit
            targetUnit)
        {
            var result = new List<ITestRun>();

            for (int run = 0; run < method.TargetInfo.NumberOfRuns; run++)
            {
                AddIso10360Run(method, doc, targets, errorUnit, targetUnit, result, run);
            }
            return result;
        }

        /// <summary>
        /// Bidirectional tests get two runs per run index, so three runs give six TestRun objects
        /// numbered 1, 1, 2, 2, 3, 3, with AreTargetsReversed choosing which direction comes first.
        /// Unidirectional tests get one run per index, all in one direction.
        /// </summary>
        private List<ITestRun> PopulateLinearReadings(IDictionary<string, ChannelInfo> channels, ITestMethod method, IList<Error> errors,
            IList<Target> targets, IUnit targetUnit)
        {
            var result = new List<ITestRun>();

            if (method.TargetInfo.IsBidirectional)
            {
                for (int run = 0; run < method.TargetInfo.NumberOfRuns; run++)
                {
                    // if the targets are reversed we need to add the reverse run first
                    if (AreTargetsReversed(targets, channels.Count))
                    {
                        AddReverseRun(channels, method, errors, targets, targetUnit, result, run);
                        AddForwardRun(channels, method, errors, targets, targetUnit, result, run);
                    }
                    else
                    {
                        AddForwardRun(channels, method, errors, targets, targetUnit, result, run);
                        AddReverseRun(channels, method, errors, targets, targetUnit, result, run);
                    }
                }
            }
            else
            {
                bool isTestContainingOnlyFwRuns = IsTestContainingOnlyFwRuns(targets);
                for (int run = 0; run < method.TargetInfo.NumberOfRuns; run++)
                {
                    if (isTestContainingOnlyFwRuns)
                    {
                        AddForwardRun(channels, method, errors, targets, targetUnit, result, run);
                    }
                    else
                    {
                        AddReverseRun(channels, method, errors, targets, targetUnit, result, run);
                    }
                }
            }
            return result;
        }

        /// <summary>
        /// index selects MaterialTemperature1, 2 or 3; sensor names must match exactly.
        /// </summary>
        private List<ChannelReading> PopulateMaterialTemperatureLog(Persistence.Repositories.Mongo_1_0.Models.TestDocument test,
            CalibrationTestDocument testDoc, int index)
        {
            var entries =
                test.EnvironmentalLog.Where(
                    entry => entry.SensorName == ("MaterialTemperature" + index.ToString())).OrderBy(
                        entry => entry.Timestamp);

            var unit = m_unitService.FindUnit("Celsius", "UT_TEMPERATURE");

            var result = new List<ChannelReading>();
            if (entries.Count() > 0)
            {
                var name = "MaterialTemperature" + index.ToString();
                testDoc.Channels.Add(name,
                    new ChannelInfo(name, "Env", unit) { DisplayName = name, EquipmentItemName = "Material temperature sensor" });
                foreach (var entry in entries)
                {
                    result.Add(new ChannelReading
                    {
                        TimeStamp = entry.Timestamp,
                        Value = new Reading<Measurement>(new Measurement(entry.Value, unit)),
                        Status = (SensorStatus)entry.Status
                    });
                }
            }
            return result;
        }
        /// <summary>
        /// Adds the fields search needs, with the same rules as a full load: "ISO-10360" maps to
        /// ISO10360, six channels mean SixDoF, and equipment is listed as product and serial joined
        /// by a space, skipping items without device info.
        /// </summary>
        private void PopulateSearchableHeader(TestDocument td, SearchableTestHeader header)
        {
            TargetSequenceKind tsKind = TargetSequenceKind.ISO10360;

            Enum.TryParse(td.TestMethod.TargetSequenceKind.Trim(), out tsKind);
            header.TargetSequenceKind = tsKind;

            if (td.TestMethod.TargetSequenceKind.Equals("ISO-10360", StringComparison.InvariantCultureIgnoreCase))
            {
                header.TargetSequenceKind = TargetSequenceKind.ISO10360;
            }

            if (td.ChannelInformation.Count == 6)
            {
                header.MeasurementMode = MeasurementModes.SixDoF;
            }
            else
            {
                header.MeasurementMode = (MeasurementModes)td.TestMethod.MeasurementMode;
            }
            
            header.Notes = td.TestInfo.TestNotes;

            var names = td.EquipmentList.Where(e => ReferenceEquals(e.DeviceInfo, null) == false)
                .Select(e => e.DeviceInfo.Product + " " + e.DeviceInfo.SerialNumber);
            header.TestEquipment = names;
            header.TriggerMode = td.TestMethod.TriggerSettings.TriggerMode;
        }

        /// <summary>
        /// Deserializes one exported test and inserts it unless a test with the same _id exists, in
        /// which case it is reported ALREADY_EXISTS and nothing changes. A new test is linked to
        /// its machine, given channel information when it has none, given regenerated targets for
        /// .carto files, and tagged as imported.
        /// </summary>
        private void ReadTestDocument(Dictionary<string, string> importResult, JsonSerializer serializer, string filePath, TextReader tr, Tag importedTagUD, Tag importedTagSYS)
        {
            // A null result, such as from an empty file, adds no entry to the results.
            var testDocument = (TestDocument)serializer.Deserialize(tr, typeof(TestDocument));
            if (ReferenceEquals(testDocument, null) == false)
            {
                var filter = Builders<BsonDocument>.Filter.Eq("_id", testDocument.Id);
                var bson = m_testDocCollection.Find(filter).FirstOrDefault();
                if (ReferenceEquals(bson, null))
                {
                    // merge with existing machine definition & axis definition in DB
                    LinkMachine(testDocument);

                    // if there is no channel information, that means that it's an old xml test file.
                    //So we need to re-construct the channel information.
                    if (testDocument.ChannelInformation.Count == 0)
                    {
                        PopulateChannelInfoFromErrors(testDocument);
                    }

                    // if the import file is a .carto file, we need to programmatically add the target list
                    // Carto files only store the START..END..INCREMENT & owing to poor design from Telesto, THOSE ARE WRONG
                    if (Path.GetExtension(filePath).ToLower().Equals(".carto"))
                        testDocument.TestMethod.InitialiseTargets(testDocument.TestMethod.TargetTemplate.TargetResolution);

                    // get rid of accidently imported  tag.                  
                    CheckToSeeIfImportedTagExist(testDocument);

                    // Old import tags are stripped first; the same check would otherwise remove
                    // these new ones, which have the same three-word shape.
                    testDocument.Tags.Add(importedTagSYS);
                    testDocument.Tags.Add(importedTagUD);

                    // because the test document must have the mathod & axis defininitions extracted back out
                    // we are going to serialize them to bson here and replace the POCOs
                    var bsonTestDocument = testDocument.ToBsonDocument();

                    // SHOULD be an easier way via standards to remove Errors & Reconstruction, but the BsonConvention leads to Errors being the Primary 
                    var bsonErrorsDocument = new BsonDocument();
                    // Errors are cut out of the test and stored as a one-element document in
                    // GridFS under the test title; the returned ObjectId goes under ErrorsId, the
                    // field the load and export paths merge back.
                    bsonErrorsDocument.Add("Errors", bsonTestDocument.GetValue("Errors"));
                    bsonTestDocument.Remove("Errors");

                    byte[] serializedErrors = bsonErrorsDocument.ToBson();
                    ObjectId errobjId = m_gridFs.UploadFromBytes(testDocument.TestInfo.TestTitle, serializedErrors);
                    bsonTestDocument.Add("ErrorsId", errobjId);

                    // The test is stored only after its errors are uploaded, so each test inserted
                    // here has an ErrorsId that resolves.
                    m_testDocCollection.InsertOne(bsonTestDocument);
                    importResult.Add(Path.GetFileNameWithoutExtension(filePath),
                        "SUCCESS");
                }
                else
                {
                    importResult.Add(Path.GetFileNameWithoutExtension(filePath),
                        "ALREADY_EXISTS");
                }
            }
        }

        /// <summary>
        /// Pulls every element of the test's Tags array whose _id equals the tag's id, in the
        /// standard Guid form tags are written with. A null tag does nothing and returns false;
        /// true means the update was sent, not that an element was removed.
        /// </summary>
        private bool RemoveTag(Guid entity, Tag deletedTag)
        {
            if (ReferenceEquals(deletedTag, null) == false)
            {
                var filter = Builders<BsonDocument>.Filter.Eq("_id", entity);
                var update = Builders<BsonDocument>.Update.Pull("Tags",
                    new BsonDocument { { "_id", new BsonBinaryData(deletedTag.Id, GuidRepresentation.Standard) } });
                m_testDocCollection.UpdateOne(filter, update);
                return true;
            }
            return false;
        }

        /// <summary>
        /// Writes the repository id as the only line of Repo.version; IsVersionFile skips that file
        /// on import.
        /// </summary>
        private void SaveVersionFile(string tempFolderPath)
        {
            using (TextWriter writer = new StreamWriter(Path.Combine(tempFolderPath, "Repo.version")))
            {
                writer.WriteLine(TestRepositoryId);
                writer.Flush();
            }
        }

        /// <summary>
        /// Replaces each character the platform forbids in file names with "_"; for example "Run
        /// 1/2" becomes "Run 1_2".
        /// </summary>
        private string ValidatePathForInvalidChars(string testDocName)
        {
            foreach (var invalidChar in Path.GetInvalidFileNameChars())
            {
                testDocName = testDocName.Replace(invalidChar.ToString(), "_");
            }
            return testDocName;
        }
        #endregion Private Methods

    }
}
