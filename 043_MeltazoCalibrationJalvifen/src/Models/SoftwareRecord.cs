/*
 * Stores the name, version and author of a piece of software linked from a test document.
 */
using System;

namespace Meltazo.Calibration.Jalvifen.Models
{
    public class SoftwareRecord : Identifiable
    {
        public SoftwareRecord() { }

        public string Name { get; set; }
        public string Version { get; set; }
        public string Author { get; set; }
    }

}
