namespace Meltazo.Calibration.Valrevia.LorveVik.Models
{
    using System;
    using System.Collections.Generic;

    /// <summary>Tag.</summary>
    /// <seealso cref="Identifiable" />
    public class Tag : Identifiable
    {
        /// <summary>The test documents.</summary>
        private List<TestDocument> m_testDocuments;

        /// <summary>Initializes a new instance of the <see cref="Tag" /> class.</summary>
        public Tag()
        {
            // The list is created here and only exposed through a getter, so callers add and
            // remove tags' documents in place and never see null.
            this.m_testDocuments = new List<TestDocument>();
            // Tags start out as not user defined; callers must set the flag for tags an operator
            // creates.
            this.UserDefined = false;
        }

        /// <summary>Gets or sets the name.</summary>
        /// <value>
        /// The name.
        /// </value>
        public String Name { get; set; }

        /// <summary>Gets or sets a value indicating whether [user defined].</summary>
        /// <value>
        /// <c>true</c> if [user defined]; otherwise, <c>false</c>.
        /// </value>
        public Boolean UserDefined { get; set; }

        /// <summary>Gets the test documents.</summary>
        /// <value>
        /// The test documents.
        /// </value>
        public IList<TestDocument> TestDocuments
        {
            get
            {
                return this.m_testDocuments;
            }
        }
    }
}
