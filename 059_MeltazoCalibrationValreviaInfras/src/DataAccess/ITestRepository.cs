namespace Meltazo.Calibration.Valrevia.Infrastructure.DataAccess
{
    using Meltazo.Calibration.Valrevia.Model.Interface;
    using System;
    using System.Collections.Generic;
    using Meltazo.Calibration.Valrevia.Model.Library;
    using System.Threading.Tasks;

    /// <summary>
    /// Defines the interface to all Test Repositories - this includes local files and
    /// remote databases - but hides the implementation from data consumers. Allows
    /// for abstraction of data storage so easy swapping of data stores without
    /// affecting data consumers.
    /// </summary>
    public interface ITestRepository
    {
        /// <summary>
        /// Exports all the supplied tests
        /// </summary>
        /// <param name="tests">A dictionary of tests with the id of the tests</param>
        /// <param name="folderPath">The destination for the exported tests</param>
        void Export(IDictionary<Guid, string> tests, string folderPath);

        /// <summary>
        /// Returns all test headers
        /// </summary>
        Task<IEnumerable<TestHeader>> GetAllHeadersAsync();

        /// <summary>
        /// Returns a specific test
        /// </summary>
        /// <param name="testId">The test's unique identifier</param>
        /// <returns>The test object</returns>
        Task<ITest> GetTestAsync(Guid testId);

        /// <summary>
        /// Opens a test from a file path (or the equivalent)
        /// </summary>
        ITest OpenTest(string filePath, IMachineRepository macRepo);

        /// <summary>
        /// Preforms a search on the Test Repository
        /// </summary>
        /// <param name="query">The search query as a struct</param>
        /// <returns>The collection of tests headers that satisfy the search</returns>
        Task<IEnumerable<TestHeader>> SearchAsync(SearchQuery query);

        /// <summary>
        /// Preforms a search on the Test Repository
        /// </summary>
        /// <param name="searchString">The search text</param>
        /// <returns>The collection of tests headers that satisfy the search</returns>
        Task<IEnumerable<TestHeader>> QuickSearch(string searchString);

        /// <summary>
        /// Updates the test object in the repository
        /// </summary>
        /// <param name="uniqueId">Typically will be a file path 
        /// or a long matching an id in the database but 
        /// should should more generally be seen as 
        /// whatever is unique to the test</param>
        /// <param name="newData">An ITest</param>
        bool Update(object uniqueId, ITest newData);
    }

    /// <summary>
    /// Used to indicate the type of test repository
    /// </summary>
    public enum QueryType { File, Database };

    /// <summary>
    /// A structure for sending search queries to a test repository
    /// </summary>
    public struct SearchQuery
    {
        /// <summary>
        /// Title of the test
        /// </summary>
        public string Title;

        /// <summary>
        /// Any notes belonging to the test
        /// </summary>
        public string Notes;

        /// <summary>
        /// Type of operator
        /// </summary>
        public string Operator;

        /// <summary>
        /// Start date range
        /// </summary>
        public DateTime? StartDateRange;

        /// <summary>
        /// End date range
        /// </summary>
        public DateTime? EndDateRange;

        /// <summary>
        /// Machine identification filter. This field and the criteria below it are nullable, as are
        /// the ones above; a null or unset field is taken as not constraining the search.
        /// </summary>
        public string MachineSerial;

        /// <summary>
        /// Name of the machine the test was run on.
        /// </summary>
        public string MachineName;

        /// <summary>
        /// Model of the machine the test was run on.
        /// </summary>
        public string MachineModel;

        /// <summary>
        /// Axis the test measured.
        /// </summary>
        public string AxisUnderTest;

        /// <summary>
        /// Kind of measuring equipment used for the test.
        /// </summary>
        public string EquipmentKind;

        /// <summary>
        /// Serial of the measuring equipment used.
        /// </summary>
        public string EquipmentSerial;

        /// <summary>
        /// Model of the measuring equipment used.
        /// </summary>
        public string EquipmentModel;

        /// <summary>
        /// Run type of the test.
        /// </summary>
        public string TestRunType;

        /// <summary>
        /// Target sequence used during the test.
        /// </summary>
        public string TargetSequence;

        /// <summary>
        /// Nullable so that "any direction" can be told apart from false; null leaves the filter
        /// off.
        /// </summary>
        public bool? IsBidirectional;

        /// <summary>
        /// User tag the test must carry.
        /// </summary>
        public string Tag;

        /// <summary>
        /// System tag the test must carry.
        /// </summary>
        public string SystemTag;

        /// <summary>
        /// Trigger mode used to capture the test.
        /// </summary>
        public string TriggerMode;

        /// <summary>
        /// Nullable so that an unset mode matches every measurement mode.
        /// </summary>
        public MeasurementModes? MeasurementMode;
    }
}
