using System.Collections.Generic;
using System.Xml.Serialization;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels;

namespace Meltazo.Calibration.Valrevia.TestExplorer.Services
{
    /// <summary>
    /// This class is used to serialize or deserialize the equipment information section of test data.
    /// </summary>
    public class EquipmentDetails
    {
        /// <summary>
        /// Gets or sets the details.
        /// </summary>
        /// <value>The details.</value>
        [XmlElement(Type = typeof(NameValuePair))]
        public List<NameValuePair> Details { get; set; }

        /// <summary>
        /// Gets or sets the name.
        /// </summary>
        /// <value>The name.</value>
        public string Name { get; set; }
    }
}
