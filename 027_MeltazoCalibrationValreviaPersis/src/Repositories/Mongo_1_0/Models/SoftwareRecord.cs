namespace Meltazo.Calibration.Valrevia.Persistence.Repositories.Mongo_1_0.Models {
    using System.Diagnostics.CodeAnalysis;

    using Microsoft.Practices.Unity.Utility;

    /// <summary>
    /// Represents the XM interface software details.
    /// </summary>
    public class SoftwareRecord {

        /// <summary>
        /// Gets or sets the manufacturer of the software.
        /// </summary>
        public string Author { get; set; }

        /// <summary>
        /// Gets or sets the name of the software.
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets the software version.
        /// </summary>
        public string Version { get; set; }
    }
}
