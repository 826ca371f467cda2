namespace Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models {
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;

    /// <summary>
    /// Represents a tag on a TestDocument.
    /// </summary>
    public class Tag : Identifiable {
        #region Fields

        private List<TestDocument> m_testDocuments;
        #endregion

        #region Static Fields

        /// <summary>
        /// Represents the <i>Deleted</i> tag.
        /// </summary>
        [SuppressMessage("Microsoft.Security", "CA2104:DoNotDeclareReadOnlyMutableReferenceTypes")]
        public static readonly Tag Deleted = new Tag { Name = "Deleted", UserDefined = false };
        #endregion

        #region Constructors

        /// <summary>
        /// Initializes a new instance of <see cref="Tag"/> class.
        /// </summary>
        public Tag() {
            // The backing list is created here and has no setter, so TestDocuments is never null.
            // New tags default to system tags, with UserDefined false.
            this.m_testDocuments = new List<TestDocument>();
            this.UserDefined = false;
        }
        #endregion

        #region Properties

        /// <summary>
        /// Gets or sets the tag name.
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Gets the documents that have this tag.
        /// </summary>
        public IList<TestDocument> TestDocuments {
            get { return this.m_testDocuments; }
        }

        /// <summary>
        /// Gets or sets a value indicating whether this is user tag.
        /// </summary>
        /// <value>
        /// <see langword="true" /> if user tag; otherwise, <see langword="false" />.
        /// </value>
        public bool UserDefined { get; set; }

        #endregion
   }
}
