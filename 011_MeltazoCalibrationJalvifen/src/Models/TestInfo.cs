/*
 * Test metadata whose Operator defaults to the user name from Environment.UserName, and whose
 * title and notes start as empty strings rather than null.
 */
using System;

namespace Meltazo.Calibration.Jalvifen.Models
{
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
