namespace Meltazo.Calibration.Valrevia.Infrastructure.DataAccess
{
    using System.Collections.Generic;
    using System.Threading.Tasks;

    /// <summary>
    /// Defines an object that is capable of tagging tests
    /// based on a shared identifier
    /// </summary>
    public interface ISupportTagging<T>
    {
        /// <summary>
        /// Adds a tag to the test object with a specific id
        /// </summary>
        /// <param name="testId">the unique identifier of the test to be tagged</param>
        /// <param name="tagName">the test this test should be tagged with</param>
        /// <returns>true if successful</returns>
        bool AddTag(T testId, string tagName);

        /// <summary>
        /// Remove a tag from the test object with a specific id
        /// </summary>
        /// <param name="testId">the unique identifier of the test that is to have a tag removed</param>
        /// <param name="tagName">the name of the tag to be removed</param>
        /// <returns>true if successful</returns>
        bool RemoveTag(T testId, string tagName);

        /// <summary>
        /// Gets all the tag names matching tests having a shared tag
        /// </summary>
        /// <returns>a collection of strings = each element is the name of a tag in the repository</returns>
        Task<IEnumerable<string>> GetAllTagsAsync();

        /// <summary>
        /// Gets all the tags associated with a specific test
        /// </summary>
        /// <param name="testId">the id of the test in question</param>
        /// <returns>a collection of strings = each element is a tag</returns>
        List<string> GetTagsForTest(T testId);
    }
}
