namespace Meltazo.Calibration.Jalvifen.Models
{
    /// <summary>
    /// Represents the software used for a particular test.
    /// </summary>
    public class SoftwareRecord
    {
        /// <summary>
        /// The Name of the software.
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// The version number.
        /// Unfortunately, because of legacy Mongo storage, this can't be a Version type.
        /// </summary>
        public string Version { get; set; }

        /// <summary>
        /// The Author of the software.
        /// </summary>
        public string Author { get; set; }
    }
}
