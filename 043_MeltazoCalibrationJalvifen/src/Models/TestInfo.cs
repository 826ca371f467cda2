/*
 * Test metadata with no key of its own; Operator starts as Environment.UserName, and the title and
 * notes start empty rather than null.
 */
using System;

namespace Meltazo.Calibration.Jalvifen.Models
{
    /// <summary>
    /// The metadata for the test
    /// </summary>
    public class TestInfo
    {
        public TestInfo()
        {
            Operator = Environment.UserName;
            TestTitle = string.Empty;
            TestNotes = string.Empty;
        }

        public string Operator { get; set; }

        public string TestTitle { get; set; }

        public string TestNotes { get; set; }
    }
}
