namespace MongoMigrate
{
    using System.Data.Entity;
    using System.Linq;
    using System.Threading.Tasks;

    using Meltazo.Calibration.Jalvifen.Data;
    using Meltazo.Calibration.Jalvifen.Models;

    /// <summary>
    /// Copies the XM60 (multi-axis) tests of the older SQL store into the Mongo repository.
    /// </summary>
    internal static class CartoDbImport
    {
        public static async Task GetMongoXM60System(this CartoDb cartoDb, MongoRepository repository)
        {
            var tests = await cartoDb.TestDocuments
                .Include(t => t.TestMethod)
                .Where(t => t.TestMethod.MeasurementMode == MeasurementMode.MultiAxis)
                .ToListAsync();

            foreach (var test in tests)
            {
                await repository.Add(test);
            }
        }
    }
}
