namespace Meltazo.Calibration.Valrevia.Model.Session
{
    using System;
    using System.Collections.Generic;
    using System.Diagnostics.CodeAnalysis;

    /// <summary>
    /// Test session that contains unique id, date and list of test ids.
    /// </summary>
    [ExcludeFromCodeCoverage]
    public class TestSession
    {
        /// <summary>
        /// Initialises a new instance of the <see cref="TestSession"/> class.
        /// </summary>
        public TestSession()
        {
            // The list is created here so a new session can take test ids at once without a null
            // check; the setter can still replace it, including with null.
            TestIds = new List<Guid>();
        }

        /// <summary>
        /// Gets or sets the date.
        /// </summary>
        /// <value>The date.</value>
        public DateTime Date { get; set; }

        /// <summary>
        /// Gets or sets the identifier.
        /// </summary>
        /// <value>The identifier.</value>
        public Guid Id { get; set; }

        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        /// <value>The name.</value>
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the test ids.
        /// </summary>
        /// <value>The test ids.</value>
        public List<Guid> TestIds { get; set; }
    }
}
