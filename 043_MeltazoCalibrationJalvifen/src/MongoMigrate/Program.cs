namespace MongoMigrate
{
    using System;
    using System.Collections.Generic;
    using System.IO;
    using System.IO.Compression;
    using System.Linq;
    using System.Reflection;
    using System.Threading.Tasks;

    using global::MongoMigrate.MongoMigrations;

    using MongoDB.Bson;
    using MongoDB.Driver;

    using Newtonsoft.Json;

    using Meltazo.Calibration.Jalvifen.Data;
    using Meltazo.Calibration.Jalvifen.Models;
    using Meltazo.Calibration.Jalvifen.Properties;

    using EnvironmentalReading = Meltazo.Calibration.Jalvifen.Models.XC.EnvironmentalReading;
    using XM60AlignmentRecord = Meltazo.Calibration.Jalvifen.Models.XM60.XM60AlignmentRecord;

    internal class Program
    {
        private static void Main(string[] args)
        {
            try
            {
                // The SQL import runs first and any failure in it is ignored, so the Mongo
                // migrations still run afterwards.
                MigrateSqlData().Wait();
            }
            catch
            {
            }

            // Migrations must run before the store is cleared, because they upgrade whatever
            // documents already exist.
            MigrateMongoData().Wait();
            ImportSampleData().Wait();

            Console.WriteLine("Done!");
        }

        private static async Task MigrateMongoData()
        {
            // Only types with a public parameterless constructor are picked up; a migration that
            // needs arguments is silently skipped.
            IEnumerable<IMongoMigrate> migrations =
                Assembly.GetExecutingAssembly().GetTypes().Where(
                        t =>
                        t.GetInterfaces().Contains(typeof(IMongoMigrate))
                        && t.GetConstructor(Type.EmptyTypes) != null).Select(t => Activator.CreateInstance(t) as IMongoMigrate);
            // Ordering by Version makes each migration see the output of all earlier ones, e.g.
            // 20160816 runs before 20160906.
            migrations = migrations.OrderBy(x => x.Version);

            foreach (IMongoMigrate migration in migrations)
            {
                await migration.Up();
            }
        }

        private static async Task ImportSampleData()
        {
            var repository = new MongoRepository(Settings.Default.MongoConnectionString, Settings.Default.MongoRepositoryName);
            // This empties the repository after the migrations have run, so nothing migrated is
            // kept.
            await repository.DeleteAll();
        }

        private static async Task MigrateSqlData()
        {
            var repository = new MongoRepository(Settings.Default.MongoConnectionString, Settings.Default.MongoRepositoryName);
            CartoDb cartoDb = new CartoDb();

            // Import the XM60 system
            await cartoDb.GetMongoXM60System(repository);
        }

        /// <summary>
        /// function used to convert objects to XM60 compatible form since XM60 only contains a subset of what SMX35 contains
        /// </summary>
        /// <param name="record">The source record.</param>
        /// <returns>copied record</returns>
        private static XM60AlignmentRecord CopyAlignmentRecord(Meltazo.Calibration.Jalvifen.Models.XM60AlignmentRecord record)
        {
            // A null source yields an empty record, so callers never receive null.
            if (record == null)
            {
                return new XM60AlignmentRecord();
            }

            return new XM60AlignmentRecord()
            {
                AbsolutePitch = record.AbsolutePitch,
                AbsoluteYaw = record.AbsoluteYaw,
                BatteryChargeRemaining = record.BatteryLevel,
                Intensity = record.Intensity,
                Roll = record.Roll,
                SignalStrength = record.SignalStrength,
                StraightnessX = record.StraightnessX,
                StraightnessY = record.StraightnessY,
            };
        }

        /// <summary>
        /// function used to convert objects to XC80 compatible form since XM60 only contains a subset of what SMX35 contains
        /// </summary>
        /// <param name="reading">The source record.</param>
        /// <returns>copied record</returns>
        private static EnvironmentalReading CopyEnvironmentalReading(Meltazo.Calibration.Jalvifen.Models.EnvironmentalReading reading)
        {
            // Unlike the alignment copy, this throws on a null reading.
            return new EnvironmentalReading()
            {
                SensorName = reading.SensorName,
                Status = reading.Status,
                Timestamp = reading.Timestamp,
                Unit = reading.Unit,
                Value = reading.Value,
            };
        }

        /// <summary>
        /// Imports test data from zip file to mongodb
        /// </summary>
        /// <param name="zipFilePath">The path of the .ZIP file containing test documents.</param>
        /// <param name="repository">The repository to save tests into to.</param>
        /// <returns>The task being performed asynchronously.</returns>
        private static async Task ImportTests(string zipFilePath, MongoRepository repository)
        {
            // Each import gets its own random folder, so concurrent runs do not overwrite each
            // other's extracted files.
            string tempFolderPath = GetTemporaryDirectory();
            List<string> extractedFiles = UnzipAndExtractTests(zipFilePath, tempFolderPath);

            var jsonSerializerSettings = new JsonSerializerSettings()
                                           {
                                               PreserveReferencesHandling =
                                                   PreserveReferencesHandling
                                                   .Objects
                                           };

            var serializer = JsonSerializer.Create(jsonSerializerSettings);

            foreach (var file in extractedFiles)
            {
                // A bad or undecryptable entry gives an empty string, which deserialises to null
                // and fails at the axis lookup.
                var metadataGenerator = new MetadataGenerator();
                string decrypted = metadataGenerator.TransformInv(file);
                using (TextReader tr = new StringReader(decrypted))
                {
                    await ImportTest(tr, serializer, repository);
                }
            }

            // The folder is removed only when every file imported; an exception above leaves it
            // behind.
            Directory.Delete(tempFolderPath, true);
        }

        /// <summary>
        /// Imports a test from a JSON string into a repository
        /// </summary>
        /// <param name="tr">A TextReader object containing the JSON test</param>
        /// <param name="serializer">The JSON deserializer to use</param>
        /// <param name="repository">Repository that the test document will be inserted into</param>
        /// <returns>A task for the insertion</returns>
        private static async Task ImportTest(TextReader tr, JsonSerializer serializer, MongoRepository repository)
        {
            var testDocument =
                serializer.Deserialize<TestDocument>(
                    new JsonTextReader(
                        tr));

            string axisName = testDocument.TestMethod.AxisDefinition.AxisName;

            // Both placeholder names mean the axis was not chosen by the user, so they are treated
            // as auto-detected.
            testDocument.TestMethod.AutoDetectAxis =
                axisName == "AxisNames_AutoDetect"
                || axisName == "AxisNames_NotSpecified";

            Guid id = await repository.Add(testDocument);
        }

        /// <summary>
        /// Unzips test documents from zip file and calls import test for each test document found
        /// </summary>
        /// <param name="zipFilePath">The path of the .ZIP file containing test documents.</param>
        /// <param name="tempFolderPath">The path to extract into.</param>
        /// <returns>A List of all the test documents that were stored in the zip file.</returns>
        private static List<string> UnzipAndExtractTests(string zipFilePath, string tempFolderPath)
        {
            var extractedFiles = new List<string>();
            
            try
            {
                ZipArchive zip = ZipFile.OpenRead(zipFilePath);

                // An empty archive returns an empty list and nothing is imported.
                if (zip.Entries != null && zip.Entries.Count > 0)
                {
                    foreach (ZipArchiveEntry entry in zip.Entries)
                    {
                        // ExtractToFile does not create subfolders and will not overwrite, so
                        // nested or duplicate entries throw and end extraction.
                        entry.ExtractToFile(Path.Combine(tempFolderPath, entry.FullName));
                        extractedFiles.Add(Path.Combine(tempFolderPath, entry.FullName));
                    }
                }
            }
            catch (Exception)
            {
            }

            return extractedFiles;
        }

        /// <summary>
        /// Gets a temporary directory to unzip data to
        /// </summary>
        /// <returns>The path to the temporary directory</returns>
        private static string GetTemporaryDirectory()
        {
            string tempDirectory = Path.Combine(Path.GetTempPath(), Path.GetRandomFileName());
            Directory.CreateDirectory(tempDirectory);
            return tempDirectory;
        }
    }
}
