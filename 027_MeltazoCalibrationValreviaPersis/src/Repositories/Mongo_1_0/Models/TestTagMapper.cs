/*
 * Holds a list of tags on top of Identifiable, starting with an empty list rather than null.
 */
namespace Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models
{
    using System.Collections.Generic;

    public class TestTagMapper : Identifiable
    {
        public TestTagMapper()
        {
            Tags = new List<Tag>();
        }

        #region Public members

        public IList<Tag> Tags { get; set; }

        #endregion
    }
}
