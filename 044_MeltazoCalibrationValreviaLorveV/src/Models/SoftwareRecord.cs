namespace Meltazo.Calibration.Valrevia.LorveVik.Models
{
    using System;

    /// <summary>SoftwareRecord.</summary>
    /// <seealso cref="Meltazo.Calibration.Valrevia.LorveVik.Models.Identifiable" />
    public class SoftwareRecord : Identifiable
    {
        /// <summary>Gets or sets the author.</summary>
        /// <value>
        /// The author.
        /// </value>
        public String Author { get; set; }

        /// <summary>Gets or sets the name.</summary>
        /// <value>
        /// The name.
        /// </value>
        public String Name { get; set; }

        /// <summary>Gets or sets the version.</summary>
        /// <value>
        /// The version.
        /// </value>
        public String Version { get; set; }
    }
}
