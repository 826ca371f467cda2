namespace Meltazo.Calibration.Valrevia.Infrastructure.DataAccess
{
    using Meltazo.Calibration.Valrevia.Model.Interface;
    using System.Collections.Generic;

    /// <summary>
    /// Defines the public methods and properties of an object
    /// capable of importing and exporting a set of tests
    /// </summary>
    public interface ISupportImportExport<T>
    {
        /// <summary>
        /// Exports the chosen tests to their file paths
        /// </summary>
        /// <param name="tests">A dictionary of test file paths with the id of the tests</param>
        /// <param name="folderPath">The destination for the exported files</param>
        Dictionary<string, string> ExportSetOfTests(IDictionary<T, string> tests, string folderPath);

        /// <summary>
        /// Impoers a set of tests from a collection of tests exported in a compressed for earlier
        /// Cartographer versions - returns a collection of test Guids mapped to file paths
        /// </summary>
        /// <param name="cartoFilePath">
        /// The full path to the test being imported
        /// </param>
        /// <returns>
        /// A dictionary of file paths mapped to the test Guids
        /// </returns>
        Dictionary<string, string> ImportSetOfTests(string[] cartoFilePath);

        /// <summary>
        /// Compares the active Cartographer database to the migrations script
        /// to determine if the database schema has been updated with the latest
        /// changes
        /// </summary>
        /// <returns>True if the database is up to date</returns>
        bool ComapareDBMigrations();
    }
}
