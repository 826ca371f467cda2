namespace Meltazo.Calibration.Valrevia.LorveVik.Models
{
    using System;

    /// <summary>TestInfo.</summary>
    public class TestInfo
    {
        /// <summary>Initializes a new instance of the <see cref="TestInfo"/> class.</summary>
        public TestInfo()
        {
            // The operator defaults to the Windows user running the process; title and notes start
            // empty rather than null.
            this.Operator = Environment.UserName;
            this.TestTitle = String.Empty;
            this.TestNotes = String.Empty;
        }

        /// <summary>Gets or sets the operator.</summary>
        /// <value>The operator.</value>
        public String Operator { get; set; }

        /// <summary>Gets or sets the test title.</summary>
        /// <value>The test title.</value>
        public String TestTitle { get; set; }

        /// <summary>Gets or sets the test notes.</summary>
        /// <value>The test notes.</value>
        public String TestNotes { get; set; }
    }
}
