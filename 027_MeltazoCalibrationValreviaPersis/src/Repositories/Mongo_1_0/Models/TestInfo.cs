namespace Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models {
    using System.Diagnostics.CodeAnalysis;


    /// <summary>
    /// Represents general test information.
    /// </summary>
    public class TestInfo {

        /// <summary>
        /// Initializes a new instance of <see cref="TestInfo"/> class.
        /// </summary>
        public TestInfo() {
            // Operator defaults to the Windows user running the process, and title and notes start
            // empty rather than null.
            this.Operator = System.Environment.UserName;
            this.TestTitle = string.Empty;
            this.TestNotes = string.Empty;
        }

        /// <summary>
        /// Gets or sets the operator.
        /// </summary>
        public string Operator { get; set; }

        /// <summary>
        /// Gets or sets the test title.
        /// </summary>
        public string TestTitle { get; set; }

        /// <summary>
        /// Gets or sets the test notes.
        /// </summary>
        public string TestNotes { get; set; }
    }
}
