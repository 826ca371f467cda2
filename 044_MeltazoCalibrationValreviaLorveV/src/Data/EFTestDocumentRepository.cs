/*
 * Stores, loads, exports and imports calibration test documents in a SQL Server database through
 * the Entity Framework context CartoDb. Saving and importing first run a chain of Link methods
 * that swap related records (channels, equipment, software, machine, axis, test method, trigger
 * settings, tags) for matching stored ones, so repeated data is reused and only unmatched parts
 * are inserted. Export loads each requested document, serializes it to JSON, writes one .carto
 * file per test into a temporary folder and zips that folder. Import unpacks archives,
 * deserializes each file and adds documents whose id is new. Result dictionaries map a file or
 * test name to SUCCESS, FAILED or ALREADY_EXISTS, and m_newlyAddedTags is state shared by
 * ImportTests, LinkTags and RemoveAnyEmptyTagsIfAdded.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.Data;
using System.Data.SqlClient;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using System.Threading.Tasks;
using Newtonsoft.Json;
using Meltazo.Calibration.Jalvifen.Migrations;
using Meltazo.Calibration.Valrevia.LorveVik.Interface;
using Meltazo.Calibration.Valrevia.LorveVik.Models;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using System.Data.Entity;
using System.Data.Entity.Infrastructure;
using System.Data.Entity.Migrations;
using Microsoft.Practices.Unity.Utility;

namespace Meltazo.Calibration.Valrevia.LorveVik.Data
{
    public class EFTestDocumentRepository : ITestDocumentRepository
    {
        /// <summary>
        /// Supplies the connection string for each CartoDb context and for the availability check;
        /// the existence check uses its own local server string instead.
        /// </summary>
        private readonly ConnectionBuilder m_connectionBuilder;
        /// <summary>
        /// Names of tags that LinkTags added as new. It stays null until ImportTests creates it,
        /// and LinkTags records names only when it is set. RemoveAnyEmptyTagsIfAdded reads it
        /// without a null check, so ImportTests must have run first. The list is replaced at the
        /// start of each import but not cleared afterwards, so later saves through this instance
        /// keep adding to it.
        /// </summary>
        private List<string> m_newlyAddedTags;
        /// <summary>
        /// Supplies the localized messages used in the exceptions that ImportTests throws.
        /// </summary>
        private IStringService m_stringService;

        /// <summary>
        /// Initializes a new instance of the <see cref="EFTestDocumentRepository"/> class.
        /// </summary>
        /// <param name="stringService">The stringService.</param>
        /// <param name="connectionBuilder">The connectionBuilder.</param>
        public EFTestDocumentRepository(IStringService stringService, ConnectionBuilder connectionBuilder)
        {
            m_stringService = stringService;
            m_connectionBuilder = connectionBuilder;
        }

        /// <summary>
        /// Check if the database  exist
        /// </summary>
        /// <returns>Whether the database exist or not</returns>
        [SuppressMessage("Microsoft.Security", "CA2100:Review SQL queries for security vulnerabilities")]
        public bool CheckIfDatabaseExists()
        {
            bool returnValue = true;
            string sqlStatement;
            // The catalog name gets the application database mode as a suffix when one is set; for
            // example a catalog Main in mode Beta is looked up as Main.Beta.
            string databaseName = ConnectionBuilder.CatalogName;
            if (!string.IsNullOrWhiteSpace(SettingsManager.Instance.ApplicationDatabaseMode))
            {
                databaseName = databaseName + "." + SettingsManager.Instance.ApplicationDatabaseMode;
            }

            try
            {
                // The lookup goes to the local SQLEXPRESS instance with Windows authentication,
                // not to the connection string from m_connectionBuilder.
                SqlConnection sqlConnection = new SqlConnection("server=(local)\\SQLEXPRESS;Trusted_Connection=yes");
                // The name is passed as a parameter rather than joined into the SQL text.
                sqlStatement = "SELECT database_id FROM sys.databases WHERE Name = @databaseName";

                using (sqlConnection)
                {
                    using (SqlCommand cmd = new SqlCommand(sqlStatement, sqlConnection))
                    {
                        cmd.Parameters.AddWithValue("@databaseName", databaseName);
                        sqlConnection.Open();
                        // ExecuteScalar returns null when no row matches, which leaves database_id
                        // at 0 and the result false.
                        object resultObj = cmd.ExecuteScalar();
                        int database_id = 0;

                        if (resultObj != null)
                        {
                            int.TryParse(resultObj.ToString(), out database_id);
                        }

                        returnValue = database_id > 0;
                    }
                }
            }
            catch (Exception)
            {
                // Any failure to connect or query, such as a missing SQLEXPRESS instance, counts
                // as the database not existing.
                returnValue = false;
            }

            return returnValue;
        }

        /// <summary>
        /// Check the availability of the database
        /// </summary>
        /// <returns>Return whether database is available or not</returns>
        public bool CheckIfDatabaseIsAvailable()
        {
            bool isWasSuccess = true;
            // The builder's connection string is tried only after the catalog is found. A failed
            // Open is the only thing that sets the result to false, and the using block closes the
            // connection again.
            if (CheckIfDatabaseExists())
            {
                using (SqlConnection sqlConnection = new SqlConnection(m_connectionBuilder.CreateConnectionString()))
                {
                    try
                    {
                        sqlConnection.Open();
                    }
                    catch (Exception)
                    {
                        isWasSuccess = false;
                    }
                }
            }

            return isWasSuccess;
        }

        /// <summary>
        /// Comapares the d b migrations.
        /// </summary>
        /// <returns>Returns whether migrations are compared.</returns>
        public bool ComapareDBMigrations()
        {
            // The migrations Configuration is pointed at the application's own database, so the
            // migrator reads that database's migration history.
            Configuration configuration = new Configuration { TargetDatabase = new DbConnectionInfo(this.m_connectionBuilder.CreateConnectionString(), "System.Data.SqlClient") };
            var migrator = new DbMigrator(configuration);
            var localMigrations = migrator.GetLocalMigrations();
            var databaseMigrations = migrator.GetDatabaseMigrations();
            // The database list is reversed before comparing, so the check needs the local
            // migration ids to equal the database ids read backwards, item by item. An extra,
            // missing or reordered migration gives false.
            databaseMigrations = databaseMigrations.Reverse();
            return localMigrations.SequenceEqual(databaseMigrations);
        }

        /// <summary>
        /// Extracts the tests.
        /// </summary>
        /// <param name="tests">The tests.</param>
        /// <param name="folderPath">The folder path.</param>
        /// <returns>Returns whether tests are extracted.</returns>
        public Dictionary<string, string> ExportTests(IDictionary<Guid, string> tests, string folderPath)
        {
            // Keys are test file names and values are SUCCESS or FAILED.
            Dictionary<string, string> extractResult = new Dictionary<string, string>();
            // The temporary folder holds one .carto file per test and becomes the archive's
            // contents.
            var folder = this.GetTemporaryDirectory();

            try
            {
                using (CartoDb context = new CartoDb(m_connectionBuilder.CreateConnectionString()))
                {
                    // ProcessTests fills extractResult and records per-test failures itself, so
                    // one bad test does not stop the export.
                    this.ProcessTests(tests, extractResult, folder, context);
                    // The archive always has the fixed name ExportedTests.carto inside folderPath.
                    // An earlier archive of that name is deleted first, because
                    // ZipFile.CreateFromDirectory throws when the target file already exists.
                    string zippedFilePath = Path.Combine(folderPath, "ExportedTests.carto");

                    if (System.IO.File.Exists(zippedFilePath))
                    {
                        System.IO.File.Delete(zippedFilePath);
                    }

                    ZipFile.CreateFromDirectory(folder, zippedFilePath, CompressionLevel.Optimal, false); ////bool false value indicates that root folder should not be included in the zip file
                    // The temporary folder is deleted only after the zip is written; the catch
                    // below does the cleanup when anything before this fails.
                    Directory.Delete(folder, true);
                }
            }
            catch (Exception ex)
            {
                // Any failure here is swallowed. The results gathered so far are returned marked
                // FAILED, since no archive can be relied on, and the temporary folder is removed.
                string message = ex.Message;
                // Keys are copied with ToList because assigning through the indexer while
                // enumerating Keys would invalidate the enumerator.
                foreach (var key in extractResult.Keys.ToList())
                {
                    extractResult[key] = "FAILED";
                }

                // Cleanup errors are ignored so that the result dictionary is still returned.
                try
                {
                    if (Directory.Exists(folder))
                    {
                        Directory.Delete(folder, true);
                    }
                }
                catch (IOException)
                {
                }
                catch (UnauthorizedAccessException)
                {
                }
            }

            return extractResult;
        }

        /// <summary>
        /// Creates the temp directory for setting the data for the Document and export it or import data from the document.
        /// </summary>
        /// <returns>Temp directory string.</returns>
        public string GetTemporaryDirectory()
        {
            // GetRandomFileName gives a random name, so each call creates a new folder under the
            // user's temp path; callers delete it when they are done.
            string tempDirectory = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(tempDirectory);
            return tempDirectory;
        }

        /// <summary>
        /// Gets the test document.
        /// </summary>
        /// <param name="testId">The test id.</param>
        /// <returns>TestDocument object.</returns>
        public TestDocument GetTestDocumentUsingTestId(Guid testId)
        {
            // Case trace: when no document has testId, FirstOrDefault returns null and null is
            // returned. When the query throws, the empty catch keeps this fresh blank instance, so
            // callers get an empty TestDocument rather than an exception.
            TestDocument testDocument = new TestDocument();
            using (CartoDb contex = new CartoDb(m_connectionBuilder.CreateConnectionString()))
            {
                try
                {
                    // The Include paths load the whole graph eagerly, because the context is
                    // disposed before the caller reads the navigation properties.
                    testDocument =
                    contex.TestDocuments.Include("MachineDefinition")
                    .Include("Errors").Include("Errors.ChannelInformation").Include("Errors.Target")
                    .Include("TestMethod").Include("TestMethod.AxisDefinition").Include("TestMethod.Targets")
                    .Include("TestMethod.TriggerSettings").Include("TestMethod.TargetTemplate")
                    .Include("EquipmentList").Include("EquipmentList.DeviceInfo").Include("EquipmentList.CalibrationInfo")
                    .Include("EnvironmentalLog").Include("Tags").Include("SoftwareRecord")
                    .Include("MachineDefinition.Axes")
                    .FirstOrDefault(x => x.Id == testId);
                }
                catch (Exception)
                {
                }
            }

            return testDocument;
        }

        /// <summary>
        /// Imports the tests.
        /// </summary>
        /// <param name="zipFilePath">The zip file path.</param>
        /// <returns> Returns whether tests are imported or not.</returns>
        /// <exception cref="System.InvalidOperationException">Thrown if file format is not correct</exception>
        public Dictionary<string, string> ImportTests(string[] zipFilePath)
        {
            // This folder receives the unpacked files and is deleted at the end of a completed
            // import.
            var folder = GetTemporaryDirectory();

            // Every path must end in .carto, compared without case; one wrong extension rejects
            // the whole batch before anything is unpacked.
            foreach (string path in zipFilePath)
            {
                if (!Path.GetExtension(path).ToLower().Equals(".carto"))
                {
                    throw new InvalidOperationException(string.Format(m_stringService.GetString("ImportErrorMongoToSQL"), string.Empty));
                }
            }

            // DataArchiver returns the paths of the extracted test files inside folder.
            var filePaths = DataArchiver.UnzipAndExtractTests(zipFilePath, folder);
            m_newlyAddedTags = new List<string>();
            var importResult = new Dictionary<string, string>();
            // updateDatabase is passed by ref. Once any file sets it to true it stays true, so the
            // ReadFileTests call for each later file also calls SaveChanges.
            bool updateDatabase = false;
            // A stored document carrying this tag is treated as deleted; importing it again
            // removes the tag instead of adding a copy.
            string deletedTagName = "deleted";
            // PreserveReferencesHandling.Objects matches the settings used on export, so the $id
            // and $ref links written there are resolved back into shared objects.
            JsonSerializerSettings settings = new JsonSerializerSettings { PreserveReferencesHandling = PreserveReferencesHandling.Objects };
            JsonSerializer serializer = JsonSerializer.Create(settings);
            if (this.CheckIfDatabaseIsAvailable())
            {
                // Create the database connection.
                using (CartoDb contex = new CartoDb(this.m_connectionBuilder.CreateConnectionString()))
                {
                    // newDoc is only a placeholder. ReadFileTests assigns the deserialized
                    // document to its own copy of the parameter, so this same instance is passed
                    // unchanged for every file.
                    TestDocument newDoc = new TestDocument();
                    foreach (var filePath in filePaths)
                    {
                        MetadataGenerator metadataGenerator = new MetadataGenerator();
                        // The string from TransformInv is read as the document's JSON; a null or
                        // empty result is handled separately for each database mode below.
                        var metaDataString = metadataGenerator.TransformInv(filePath);

                        // In Beta mode, a file with no transformed text is read directly as plain
                        // JSON. In any other mode such a file aborts the whole import with
                        // DBImportError.
                        if (SettingsManager.Instance.ApplicationDatabaseMode == "Beta")
                        {
                            if (string.IsNullOrEmpty(metaDataString))
                            {
                                using (TextReader tr = new StreamReader(filePath))
                                {
                                    this.ReadFileTests(importResult, ref updateDatabase, deletedTagName, serializer, contex, newDoc, filePath, tr);
                                    // continue only moves on to the next file; the using block
                                    // still disposes the reader first.
                                    continue;
                                }
                            }

                            // Otherwise the transformed text is read through an in-memory stream.
                            using (TextReader tr = new StreamReader(this.GenerateStreamFromString(metaDataString)))
                            {
                                this.ReadFileTests(importResult, ref updateDatabase, deletedTagName, serializer, contex, newDoc, filePath, tr);
                                continue;
                            }
                        }
                        else
                        {
                            if (string.IsNullOrEmpty(metaDataString))
                            {
                                throw new InvalidOperationException(string.Format(m_stringService.GetString("DBImportError"), string.Empty));
                            }

                            using (TextReader tr = new StreamReader(this.GenerateStreamFromString(metaDataString)))
                            {
                                this.ReadFileTests(importResult, ref updateDatabase, deletedTagName, serializer, contex, newDoc, filePath, tr);
                            }
                        }
                    }

                    // Runs once, after every file has been read, using the same shared context.
                    this.RemoveAnyEmptyTagsIfAdded(contex);
                }
            }
            else
            {
                // An unreachable database aborts the import with CannotConnectToDatabase before
                // any file is read.
                throw new InvalidOperationException(m_stringService.GetString("CannotConnectToDatabase"));
            }

            Directory.Delete(folder, true);
            return importResult;
        }

        /// <summary>
        /// Inserts the test document.
        /// </summary>
        /// <param name="newDoc">The new doc.</param>
        /// <returns>TestDocument object.</returns>
        public TestDocument InsertTestDocument(TestDocument newDoc)
        {
          // Create the database connection.
            using (CartoDb context = new CartoDb(this.m_connectionBuilder.CreateConnectionString(), true))
            {
                // Related records are swapped for stored matches before Add, so Add inserts only
                // the parts that had no match.
                this.LinkDataToTestDocument(newDoc, context);
                context.TestDocuments.Add(newDoc);
                context.SaveChanges();
            }

            // The same instance is returned, carrying whatever keys SaveChanges set.
            return newDoc;
        }

        /// <summary>
        /// Removes any empty tags if added.
        /// </summary>
        /// <param name="context">The context.</param>
        public void RemoveAnyEmptyTagsIfAdded(CartoDb context)
        {
            // Each pass counts and lists the Tags set again from the database and takes the tag at
            // position i. A tag is removed only when its name was recorded in m_newlyAddedTags and
            // it has no linked documents. All removals are written by the single SaveChanges at
            // the end.
            for (int i = 0; i < context.Tags.Count(); i++)
            {
                Tag tempTag = context.Tags.ToList()[i];
                if (m_newlyAddedTags.Contains(tempTag.Name) && tempTag.TestDocuments.Count == 0)
                {
                    context.Tags.Remove(tempTag);
                }
            }

            context.SaveChanges();
        }

        /// <summary>
        /// Save test  to the database.
        /// </summary>
        /// <param name="machine">The machine.</param>
        /// <param name="document">The document.</param>
        /// <exception cref="System.Data.Entity.Validation.DbEntityValidationException">When the document cannot be validated</exception>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "1")]
        public void SaveTest(MachineDefinition machine, TestDocument document)
        {
            Guard.ArgumentNotNull(machine, "machine");
            Guard.ArgumentNotNull(document, "document");

            // Make sure context is not read only.
            using (CartoDb context = new CartoDb(m_connectionBuilder.CreateConnectionString()))
            {
                // The document's axis enters linking with its id reset and its test-method list
                // cleared. LinkMachine may then swap it for a stored axis, and FormatTestMethods
                // adds the chosen test method back to whichever axis is used.
                document.TestMethod.AxisDefinition.Id = Guid.Empty;
                document.TestMethod.AxisDefinition.TestMethods.Clear();
                // Order matters. LinkChannelInfo must run before LinkChannelTestDocument so the
                // join rows point at stored channels, and LinkMachine must run before
                // LinkTestMethod because GetTestMethods filters on the axis id that LinkMachine
                // may have replaced.
                LinkChannelInfo(document, context);
                LinkEquipment(document, context);
                LinkSoftwareRecord(document, context);
                LinkMachine(document, context);
                LinkTestMethod(document, context);
                LinkTags(document, context);
                LinkChannelTestDocument(document, context);
                // Add marks the document and every related object not already tracked as new;
                // records swapped in above stay unchanged.
                context.TestDocuments.Add(document);
                try
                {
                    context.SaveChanges();
                }
                catch (System.Data.Entity.Validation.DbEntityValidationException dbEx)
                {
                    foreach (var validationErrors in dbEx.EntityValidationErrors)
                    {
                        foreach (var validationError in validationErrors.ValidationErrors)
                        {
                            // Each validation failure is traced with its property name, and then
                            // the exception is rethrown unchanged.
                            Trace.TraceInformation("Property: {0} Error: {1}", validationError.PropertyName, validationError.ErrorMessage);
                        }
                    }

                    throw;
                }
            }
        }

        /// <summary>
        /// Saves the test asynchronously.
        /// </summary>
        /// <param name="machine">The machine.</param>
        /// <param name="document">The document.</param>
        /// <returns>A task that represents saving test to the database</returns>
        public Task<Guid> SaveTestAsync(MachineDefinition machine, TestDocument document)
        {
            // StartNew runs SaveTest on a thread-pool task. An exception from the save faults the
            // task and surfaces when the task is awaited; otherwise the task's result is the saved
            // document's Id.
            return Task.Factory.StartNew(
                () =>
                {
                    this.SaveTest(machine, document);
                    return document.Id;
                });
        }

        /// <summary>
        /// Replaces the test method of the document with a matching existing one, or links it to a matching axis.
        /// </summary>
        /// <param name="document">The document.</param>
        /// <param name="testMethodsFound">The test methods found.</param>
        private static void FormatTestMethods(TestDocument document, IQueryable<TestMethod> testMethodsFound)
        {
            TestMethod testMethodFound = null;
            // Returns the first query result whose targets equal the document's targets, or null.
            testMethodFound = GetTestMethodFound(document, testMethodsFound, testMethodFound);

            if (testMethodFound != null)
            {
                // The document's own unsaved method is taken off its axis before it is replaced,
                // so the axis does not keep it as a second test method.
                document.TestMethod.AxisDefinition.TestMethods.Remove(document.TestMethod);
                document.TestMethod = testMethodFound;
            }
            else
            {
                // With no matching stored method, the document keeps its own method but moves it
                // onto the machine axis with the same name, expansion coefficient and resolution,
                // if one exists.
                AxisDefinition axisInDocument = document.MachineDefinition.Axes.FirstOrDefault(x =>
                                                                                    x.AxisName == document.TestMethod.AxisDefinition.AxisName
                                                                                            && x.MaterialExpansionCoefficient == document.TestMethod.AxisDefinition.MaterialExpansionCoefficient
                                                                                                && x.Resolution == document.TestMethod.AxisDefinition.Resolution);
                if (axisInDocument != null)
                {
                    document.TestMethod.AxisDefinition = axisInDocument;
                }
            }

            // Whichever method was chosen is then added to the chosen axis's TestMethods
            // collection.
            document.TestMethod.AxisDefinition.TestMethods.Add(document.TestMethod);
        }

        /// <summary>
        /// Runs the deferred query from GetTestMethods and compares targets position by position:
        /// the counts must be equal, and Order and Value must match at every index. For example,
        /// stored targets (1, 0.0), (2, 10.0) match document targets (1, 0.0), (2, 10.0) but not
        /// (2, 10.0), (1, 0.0). The third parameter is only the value returned when nothing
        /// matches.
        /// </summary>
        private static TestMethod GetTestMethodFound(TestDocument document, IQueryable<TestMethod> testMethodsFound, TestMethod testMethodFound)
        {
            foreach (var testMethod in testMethodsFound)
            {
                if (testMethod.Targets.Count == document.TestMethod.Targets.Count)
                {
                    bool areSame = true;
                    for (int x = 0; x < testMethod.Targets.Count; x++)
                    {
                        if (testMethod.Targets[x].Order != document.TestMethod.Targets[x].Order || testMethod.Targets[x].Value != document.TestMethod.Targets[x].Value)
                        {
                            areSame = false;
                            break;
                        }
                    }

                    if (areSame)
                    {
                        testMethodFound = testMethod;
                        break;
                    }
                }
            }

            return testMethodFound;
        }

        /// <summary>
        /// Builds a deferred query for stored test methods whose settings, trigger settings id,
        /// axis id and target template all equal the document's. Targets are included so that
        /// GetTestMethodFound can compare them without further loading.
        /// </summary>
        private static IQueryable<TestMethod> GetTestMethods(TestDocument document, CartoDb context)
        {
            return context.TestMethods.Where(x => x.IsBidirectional == document.TestMethod.IsBidirectional
                                               && x.MaterialExpansionCoefficient == document.TestMethod.MaterialExpansionCoefficient
                                                && x.NumberOfRuns == document.TestMethod.NumberOfRuns
                                                    && x.Overrun == document.TestMethod.Overrun
                                                        && x.TriggerSettings.Id == document.TestMethod.TriggerSettings.Id
                                                            && x.AveragingPeriod == document.TestMethod.AveragingPeriod
                                                                && x.TargetSequenceKind == document.TestMethod.TargetSequenceKind
                                                                    && x.AxisDefinition.Id == document.TestMethod.AxisDefinition.Id
                                                                        && x.MeasurementMode == document.TestMethod.MeasurementMode
                                                                            && x.RandomTargets == document.TestMethod.RandomTargets
                                                                                && x.TargetTemplate.FirstTarget == document.TestMethod.TargetTemplate.FirstTarget
                                                                                    && x.TargetTemplate.LastTarget == document.TestMethod.TargetTemplate.LastTarget
                                                                                        && x.TargetTemplate.TargetInterval == document.TestMethod.TargetTemplate.TargetInterval).Include(x => x.Targets);
        }

        /// <summary>
        /// Links the calibration information.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="equipment">The equipment.</param>
        private static void LinkCalibrationInfo(CartoDb context, EquipmentItem equipment)
        {
            // A calibration record counts as the same when date, organization and certificate
            // number all match; without a match, the document keeps its own record, which is then
            // inserted.
            if (equipment.CalibrationInfo != null)
            {
                CalibrationRecord calibrationRecordInDb = context.CalibrationRecords.FirstOrDefault(x =>
                    x.CalibrationDate == equipment.CalibrationInfo.CalibrationDate
                        && x.CalibrationOrg == equipment.CalibrationInfo.CalibrationOrg
                            && x.CertificateNumber == equipment.CalibrationInfo.CertificateNumber);

                if (calibrationRecordInDb != null)
                {
                    equipment.CalibrationInfo = calibrationRecordInDb;
                }
            }
        }

        /// <summary>
        /// Links the channel information.
        /// </summary>
        /// <param name="document">The document.</param>
        /// <param name="context">The context.</param>
        private static void LinkChannelInfo(TestDocument document, CartoDb context)
        {
            var channelInfos = context.ChannelInformation.ToList();

            // Each error's channel is looked up by name and unit with its own query. A match
            // replaces the error's channel object, so errors on the same stored channel end up
            // sharing the one tracked instance.
            foreach (var error in document.Errors)
            {
                var channelInfo = error.ChannelInformation;
                var channelInfoInDb = context.ChannelInformation.FirstOrDefault(c => c.ChannelName == channelInfo.ChannelName && c.Unit == channelInfo.Unit);
                if (channelInfoInDb != null)
                {
                    error.ChannelInformation = channelInfoInDb;
                }
            }
        }

        private static void LinkChannelTestDocument(TestDocument document, CartoDb context)
        {
            // The set removes duplicate channel objects, so a channel shared by several errors
            // gets only one ChannelTestDocument row; for example, three errors on channels A, A
            // and B add two rows.
            HashSet<ChannelInformation> channels = new HashSet<ChannelInformation>();
            foreach (var documentError in document.Errors)
            {
                channels.Add(documentError.ChannelInformation);
            }

            foreach (var channel in channels)
            {
                context.ChannelTestDocument.Add(new ChannelTestDocument() { Channel = channel, TestDocument = document });
            }
        }

        /// <summary>
        /// Links the device information.
        /// </summary>
        /// <param name="context">The context.</param>
        /// <param name="equipment">The equipment.</param>
        private static void LinkDeviceInfo(CartoDb context, EquipmentItem equipment)
        {
            // A device record counts as the same when serial number, manufacturer and product all
            // match.
            if (equipment.DeviceInfo != null)
            {
                DeviceRecord deviceRecordInDb = context.DeviceRecords.FirstOrDefault(x =>
                             x.SerialNumber == equipment.DeviceInfo.SerialNumber
                                 && x.Manufacturer == equipment.DeviceInfo.Manufacturer
                                     && x.Product == equipment.DeviceInfo.Product);

                if (deviceRecordInDb != null)
                {
                    equipment.DeviceInfo = deviceRecordInDb;
                }
            }
        }

        /// <summary>
        /// Links the equipment.
        /// </summary>
        /// <param name="document">The document.</param>
        /// <param name="context">The context.</param>
        private static void LinkEquipment(TestDocument document, CartoDb context)
        {
            // Each equipment item has its calibration and device records swapped for stored
            // matches.
            foreach (var equipment in document.EquipmentList)
            {
                LinkCalibrationInfo(context, equipment);
                LinkDeviceInfo(context, equipment);
            }
        }

        /// <summary>
        /// Links the machine.
        /// </summary>
        /// <param name="document">The document.</param>
        /// <param name="context">The context.</param>
        [SuppressMessage("Microsoft.Maintainability", "CA1506:AvoidExcessiveClassCoupling")]
        [SuppressMessage("Microsoft.Maintainability", "CA1502:AvoidExcessiveComplexity")]
        private static void LinkMachine(TestDocument document, CartoDb context)
        {
            if (document.MachineDefinition != null)
            {
                // The machine is matched by name and serial number, and its axes are loaded
                // together with their test methods, targets, target templates and trigger
                // settings.
                var machineDefinitionInDb =
                    context.Machines.Where(x => x.MachineName == document.MachineDefinition.MachineName && x.SerialNumber == document.MachineDefinition.SerialNumber).Include("Axes").Include("Axes.TestMethods").Include("Axes.TestMethods.Targets").Include("Axes.TestMethods.TargetTemplate").Include("Axes.TestMethods.TriggerSettings").FirstOrDefault();

                // A new machine is saved with its whole axis graph, so only the trigger settings
                // of its test methods are swapped for stored matches.
                if (machineDefinitionInDb == null)
                {
                    foreach (AxisDefinition axis in document.MachineDefinition.Axes)
                    {
                        foreach (var testMethod in axis.TestMethods)
                        {
                            LinkTriggerSettings(testMethod, context);
                        }
                    }
                }
                else
                {
                    // A stored machine replaces the document's machine. The document's axis is
                    // then either added to it as a new axis or replaced by the stored axis with
                    // the same name, expansion coefficient and resolution.
                    document.MachineDefinition = machineDefinitionInDb;
                    var axisToSave = document.TestMethod.AxisDefinition;
                    var axisDefinition = machineDefinitionInDb.Axes.FirstOrDefault(x => x.AxisName == axisToSave.AxisName && x.MaterialExpansionCoefficient == axisToSave.MaterialExpansionCoefficient && x.Resolution == axisToSave.Resolution);

                    if (axisDefinition == null)
                    {
                        machineDefinitionInDb.Axes.Add(axisToSave);
                    }
                    else
                    {
                        document.TestMethod.AxisDefinition = axisDefinition;
                    }
                }
            }
        }

        /// <summary>
        /// Links the software record.
        /// </summary>
        /// <param name="document">The document.</param>
        /// <param name="context">The context.</param>
        private static void LinkSoftwareRecord(TestDocument document, CartoDb context)
        {
            if (document.SoftwareRecord != null)
            {
                // Software counts as the same when name, version and author all match.
                var softwareInDb = context.SoftwareRecords.FirstOrDefault(x => x.Name == document.SoftwareRecord.Name && x.Version == document.SoftwareRecord.Version && x.Author == document.SoftwareRecord.Author);

                if (softwareInDb != null)
                {
                    document.SoftwareRecord = softwareInDb;
                }
            }
        }

        /// <summary>
        /// Links the test method.
        /// </summary>
        /// <param name="document">The document.</param>
        /// <param name="context">The context.</param>
        private static void LinkTestMethod(TestDocument document, CartoDb context)
        {
            if (document.TestMethod != null)
            {
                // Trigger settings are linked first because GetTestMethods filters on their id.
                LinkTriggerSettings(document.TestMethod, context);
                IQueryable<TestMethod> testMethodsFound = GetTestMethods(document, context);

                FormatTestMethods(document, testMethodsFound);
            }
        }

        /// <summary>
        /// Links the trigger settings.
        /// </summary>
        /// <param name="testMethod">The test method.</param>
        /// <param name="context">The context.</param>
        private static void LinkTriggerSettings(TestMethod testMethod, CartoDb context)
        {
            if (testMethod != null)
            {
                TriggerSettings triggerSettingsInDb = null;
                // testMethod.TriggerSettings must not be null. Two TimeBased settings with the
                // same period match whatever their width, stability or dwell; any other mode
                // compares width, stability and dwell but not period.
                if (testMethod.TriggerSettings.TriggerMode == "TimeBased")
                {
                    triggerSettingsInDb = context.TriggerSettings.Where(x =>
                                             x.TriggerMode == testMethod.TriggerSettings.TriggerMode
                                                 && x.TriggerPeriod == testMethod.TriggerSettings.TriggerPeriod).FirstOrDefault();
                }
                else
                {
                    triggerSettingsInDb = context.TriggerSettings.Where(x => x.TriggerMode == testMethod.TriggerSettings.TriggerMode
                                                                               && x.TriggerWidth == testMethod.TriggerSettings.TriggerWidth
                                                                                   && x.TriggerStability == testMethod.TriggerSettings.TriggerStability
                                                                                       && x.TriggerDwell == testMethod.TriggerSettings.TriggerDwell)
                                                                                            .FirstOrDefault();
                }

                if (triggerSettingsInDb != null)
                {
                    testMethod.TriggerSettings = triggerSettingsInDb;
                }
            }
        }

        /// <summary>
        /// A DbEntityValidationException is traced here and then rethrown. Any exception reaches the
        /// caller, which in ReadFileTests marks the file as FAILED.
        /// </summary>
        private static void SaveToDatabase(bool updateDatabase, CartoDb context)
        {
            // Nothing is written while no file has added or changed a document.
            if (updateDatabase)
            {
                try
                {
                    context.SaveChanges();
                }
                catch (System.Data.Entity.Validation.DbEntityValidationException dbEx)
                {
                    foreach (var validationErrors in dbEx.EntityValidationErrors)
                    {
                        foreach (var validationError in validationErrors.ValidationErrors)
                        {
                            Trace.TraceInformation("Property: {0} Error: {1}", validationError.PropertyName, validationError.ErrorMessage);
                        }
                    }

                    throw;
                }
            }
        }

        private System.IO.Stream GenerateStreamFromString(string s)
        {
            // The string's UTF-8 bytes back a new stream at position 0, and the StreamReader that
            // reads it disposes it.
            return new MemoryStream(Encoding.UTF8.GetBytes(s));
        }

        /// <summary>
        /// Uses the same link order as SaveTest but without resetting the axis; InsertTestDocument
        /// and the import of new documents use it.
        /// </summary>
        private void LinkDataToTestDocument(TestDocument newDoc, CartoDb context)
        {
            LinkChannelInfo(newDoc, context);
            LinkEquipment(newDoc, context);
            LinkSoftwareRecord(newDoc, context);
            LinkMachine(newDoc, context);
            LinkTestMethod(newDoc, context);
            this.LinkTags(newDoc, context);
            LinkChannelTestDocument(newDoc, context);
        }

        /// <summary>
        /// Links the tags.
        /// </summary>
        /// <param name="document">The test document.</param>
        /// <param name="context">The DbContext.</param>
        private void LinkTags(TestDocument document, CartoDb context)
        {
            // A stored tag with the same name replaces the document's tag at the same index, and
            // the document is added to that tag's TestDocuments. An unknown name is added to the
            // context as new and, once an import has created the list, recorded in
            // m_newlyAddedTags.
            for (int i = 0; i < document.Tags.Count; i++)
            {
                Tag tempTag = document.Tags[i];
                var tagInDb = context.Tags.FirstOrDefault(t => t.Name == tempTag.Name);

                if (tagInDb != null)
                {
                    document.Tags[i] = tagInDb;
                    tagInDb.TestDocuments.Add(document);
                }
                else
                {
                    context.Tags.Add(tempTag);
                    if (m_newlyAddedTags != null)
                    {
                        m_newlyAddedTags.Add(tempTag.Name);
                    }
                }
            }
        }

        /// <summary>
        /// Processes the tests.
        /// </summary>
        /// <param name="tests">The tests.</param>
        /// <param name="extractResult">The extractResult.</param>
        /// <param name="tempFolderPath">The temp folder path.</param>
        /// <param name="context">The context.</param>
        [SuppressMessage("Microsoft.Usage", "CA2202:Do not dispose objects multiple times")]
        private void ProcessTests(IDictionary<Guid, string> tests, Dictionary<string, string> extractResult, string tempFolderPath, CartoDb context)
        {
            // Each test is handled in its own try, so a failure only marks that test FAILED and
            // the loop goes on.
            using (IEnumerator<KeyValuePair<Guid, string>> enumerator = tests.GetEnumerator())
            {
                while (enumerator.MoveNext())
                {
                    KeyValuePair<Guid, string> test = enumerator.Current;
                    try
                    {
                        // A missing id leaves testDocument null, and the tag loop below then
                        // throws into the catch, which records FAILED.
                        var testDocument = context.TestDocuments.Include("MachineDefinition")
                            .Include("Errors").Include("Errors.ChannelInformation").Include("Errors.Target")
                            .Include("TestMethod").Include("TestMethod.AxisDefinition").Include("TestMethod.Targets")
                            .Include("TestMethod.TriggerSettings").Include("TestMethod.TargetTemplate")
                            .Include("EquipmentList").Include("EquipmentList.DeviceInfo").Include("EquipmentList.CalibrationInfo")
                            .Include("EnvironmentalLog").Include("Tags").Include("SoftwareRecord")
                            .Include("MachineDefinition.Axes")
                            .FirstOrDefault(x => x.Id == test.Key);

                        JsonSerializerSettings settings = new JsonSerializerSettings { PreserveReferencesHandling = PreserveReferencesHandling.Objects };
                        JsonSerializer serializer = JsonSerializer.Create(settings);
                        // Each invalid file name character becomes "_". For example, "a/b" becomes
                        // "a_b". A name that is already used gets a numbered suffix, so each test
                        // writes its own file.
                        string validTestDocumentName = ValidatePathForInvalidChars(test.Value);
                        string baseTestDocumentName = validTestDocumentName;
                        // The loop tries base_2, base_3 and so on until the name is free both in
                        // the results and on disk; for example, two tests named Run give Run and
                        // Run_2.
                        for (int copy = 2; extractResult.ContainsKey(validTestDocumentName) || File.Exists(Path.Combine(tempFolderPath, validTestDocumentName + ".carto")); copy++)
                        {
                            validTestDocumentName = baseTestDocumentName + "_" + copy;
                        }

                        var tempPath = Path.Combine(tempFolderPath, validTestDocumentName + ".carto");
                        // Each tag's document list is cut down to this document, so the JSON does
                        // not pull in other documents through the tags. Indexes are collected
                        // first and removed from the end, because removing from the front would
                        // shift the later indexes. For example, (A, this, B) records indexes 0 and
                        // 2, removes 2 and then 0, and leaves (this). The context is never saved
                        // during export, so this change is not stored.
                        foreach (var tag in testDocument.Tags)
                        {
                            List<Tuple<Guid, int>> toremoveList = new List<Tuple<Guid, int>>();
                            int counter = 0;
                            foreach (var tagTestDocument in tag.TestDocuments)
                            {
                                if (tagTestDocument.Id != testDocument.Id)
                                {
                                    toremoveList.Add(new Tuple<Guid, int>(tagTestDocument.Id, counter));
                                }

                                counter++;
                            }

                            for (int i = toremoveList.Count - 1; i >= 0; i--)
                            {
                                tag.TestDocuments.RemoveAt(toremoveList[i].Item2);
                            }
                        }

                        using (var jsonStream = new MemoryStream())
                        {
                            var jsonSerializer = JsonSerializer.Create(settings);

                            using (var strWriter = new StreamWriter(jsonStream))
                            {
                                using (var writer = new JsonTextWriter(strWriter))
                                {
                                    jsonSerializer.Serialize(writer, testDocument);
                                    // Flush pushes the JSON through the StreamWriter into
                                    // jsonStream, so Length then counts the written bytes; a test
                                    // that writes nothing gets no result entry.
                                    writer.Flush();
                                    if (jsonStream.Length > 0)
                                    {
                                        var outputData = jsonStream.ToArray();
                                        MetadataGenerator metadataGenerator = new MetadataGenerator();
                                        // The serialized bytes and the target file path go to
                                        // MetadataGenerator.Transform, and ImportTests reads the
                                        // resulting file back through TransformInv.
                                        metadataGenerator.Transform(outputData, tempPath);
                                        // The key is the cleaned file name, but the FAILED entry
                                        // below uses the raw name. A name already used got a
                                        // numbered suffix above, so this key is new.
                                        extractResult.Add(validTestDocumentName, "SUCCESS");
                                    }
                                }
                            }
                        }
                    }
                    catch (Exception)
                    {
                        // Anything thrown while loading, serializing or writing this test is
                        // recorded here under the test's raw name.
                        extractResult.Add(test.Value, "FAILED");
                    }
                }
            }
        }

        private void ReadFileTests(Dictionary<string, string> importResult, ref bool updateDatabase, string deletedTagName, JsonSerializer serializer, CartoDb context, TestDocument newDoc, string filePath, TextReader tr)
        {
            try
            {
                // The deserialized document replaces only the local newDoc parameter; the caller's
                // placeholder is not changed.
                newDoc = (TestDocument)serializer.Deserialize(tr, typeof(TestDocument));
                // The stored document is looked up by the id carried in the file, so re-importing
                // the same export finds it.
                var existingDocument = context.TestDocuments.Include("MachineDefinition")
                            .Include("Errors").Include("Errors.ChannelInformation").Include("Errors.Target")
                            .Include("TestMethod").Include("TestMethod.AxisDefinition").Include("TestMethod.Targets")
                            .Include("TestMethod.TriggerSettings").Include("TestMethod.TargetTemplate")
                            .Include("EquipmentList").Include("EquipmentList.DeviceInfo").Include("EquipmentList.CalibrationInfo")
                            .Include("EnvironmentalLog").Include("Tags").Include("SoftwareRecord")
                            .Include("MachineDefinition.Axes").FirstOrDefault(x => x.Id == newDoc.Id);

                // When the id is new, the document is linked to stored records, added, and queued
                // for saving.
                if (existingDocument == null)
                {
                    this.LinkDataToTestDocument(newDoc, context);
                    context.TestDocuments.Add(newDoc);
                    importResult.Add(Path.GetFileNameWithoutExtension(filePath), "SUCCESS");
                    updateDatabase = true;
                }
                else if (existingDocument.Tags.Count > 0)
                {
                    // A stored document tagged deleted is restored by removing that tag, and the
                    // import counts as SUCCESS. Any other existing document is left untouched and
                    // reported as ALREADY_EXISTS.
                    if (existingDocument.Tags.Select(t => t.Name).Contains(deletedTagName))
                    {
                        var tag = existingDocument.Tags.Where(t => t.Name == deletedTagName).FirstOrDefault();
                        // Removing the tag from the tracked collection is enough; SaveToDatabase
                        // writes the change.
                        existingDocument.Tags.Remove(tag);
                        updateDatabase = true;
                        importResult.Add(Path.GetFileNameWithoutExtension(filePath), "SUCCESS");
                    }
                    else
                    {
                        importResult.Add(Path.GetFileNameWithoutExtension(filePath), "ALREADY_EXISTS");
                    }
                }
                else
                {
                    importResult.Add(Path.GetFileNameWithoutExtension(filePath), "ALREADY_EXISTS");
                }

                // Validation errors are traced inside SaveToDatabase and rethrown, so a failed
                // save turns this file's result to FAILED below.
                SaveToDatabase(updateDatabase, context);
            }
            catch (Exception)
            {
                // Any failure, including a duplicate file name key in importResult, is reported as
                // FAILED for this file. Pending entities in the shared context are detached or
                // reset, so a later SaveChanges does not try to write them again.
                importResult[Path.GetFileNameWithoutExtension(filePath)] = "FAILED";
                foreach (var entry in context.ChangeTracker.Entries().Where(e => e.State != EntityState.Unchanged && e.State != EntityState.Detached).ToList())
                {
                    // Example: an added tag becomes Detached and a modified document goes back to
                    // Unchanged; deleted entries also return to Unchanged.
                    entry.State = entry.State == EntityState.Added ? EntityState.Detached : EntityState.Unchanged;
                }
            }
        }

        /// <summary>
        /// Validates the name of the test document.
        /// </summary>
        /// <param name="testDocName">Name of the test document.</param>
        /// <returns>Valied path name.</returns>
        private string ValidatePathForInvalidChars(string testDocName)
        {
            // GetInvalidFileNameChars depends on the platform, so the same name can be cleaned
            // differently on other operating systems.
            char[] inValidKeys = Path.GetInvalidFileNameChars();

            foreach (char c in inValidKeys)
            {
                testDocName = testDocName.Replace(c.ToString(), "_");
            }

            return testDocName;
        }
    }
}
