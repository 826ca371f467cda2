using System.Collections.Generic;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;





namespace Meltazo.Calibration.Jalvifen.Models
{
    /// <summary>
    /// Tags allows specific comments to be attached to the test run setting.
    /// </summary>
    public class Tag
    {
        public Tag()
        {
            UserDefined = false;
        }

        public string Name {get;set;}

        public bool UserDefined {get;set;}     

        /// <summary>
        /// Many-to-many with TestDocument.Tags in the older SQL store (043's CartoDb); get-only, so
        /// the Mongo class map leaves it out.
        /// </summary>
        public IList<TestDocument> TestDocuments { get { return m_testDocuments; } }

        private readonly List<TestDocument> m_testDocuments = new List<TestDocument>();
    }
}
