using System.Collections.Generic;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Entities
{
    /// <summary>
    /// Holds the Version release xml data.
    /// </summary>
    public class FileVersionInfoData
    {
        /// <summary>
        /// Gets or sets the Product version.
        /// </summary>
        /// <value>Product version.</value>
        public string ProductVersion { get; set; }

        /// <summary>
        /// Gets or sets the Product name.
        /// </summary>
        /// <value>Product name.</value>
        public string ProductName { get; set; }

        /// <summary>
        /// Gets or sets the Description.
        /// </summary>
        /// <value>Description.</value>
        public string Description { get; set; }

        /// <summary>
        /// Gets or sets the Url.
        /// </summary>
        /// <value>Url.</value>
        public string Url{ get; set; }

        /// <summary>
        /// Gets or sets the Highlights List.
        /// </summary>
        /// <value>Highlights List.</value>
        public List<string> Highlights { get; set; }

        /// <summary>
        /// Gets or sets the Flag informing the new Update is available or not.
        /// </summary>
        /// <value>Flag informing the new Update is available or not</value>
        public bool UpdateIsAvailable { get; set; }
    }
}
