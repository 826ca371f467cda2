#region

using System.Collections.Generic;
using System.Xml.Serialization;

#endregion

namespace Meltazo.Calibration.Valrevia.Iso230.Part2.Printing
{
    /// <summary>
    /// Runs value collection for print model
    /// </summary>
    public class RunValuesCollection
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="RunValuesCollection"/> class.
        /// </summary>
        public RunValuesCollection()
        {
            // Values starts empty, so a run with no pairs serializes as an empty array rather than
            // being left out.
            Values = new List<BidirectionalValuePair>();
        }

        /// <summary>
        /// Gets or sets the index.
        /// </summary>
        /// <value>
        /// The index.
        /// </value>
        public int Index { get; set; }

        /// <summary>
        /// Gets or sets the values.
        /// </summary>
        /// <value>
        /// The values.
        /// </value>
        [XmlArrayItem("BidirectionalValuePair")]
        public List<BidirectionalValuePair> Values { get; set; }
    }
}
