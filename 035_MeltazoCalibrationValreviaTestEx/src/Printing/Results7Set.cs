/*
 * Groups the targets of one result block with per-run measurement and position collections, which
 * reuse RunValuesCollection under different XML item names.
 */
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Meltazo.Calibration.Valrevia.TestExplorer.Printing
{
    public class Results7Set
    {
        public Results7Set()
        {            
            Targets = new List<FormattedTarget>();
            Measurements = new List<RunValuesCollection>();
            
        }
        [XmlArrayItem("Targets")]
        public List<FormattedTarget> Targets { get; set; }

        [XmlArrayItem("RunValuesCollection")]
        public List<RunValuesCollection> Measurements { get; set; }

        /// <summary>
        /// Not created by the constructor, so it stays null until a caller assigns it.
        /// </summary>
        [XmlArrayItem("RunPositionCollection")]
        public List<RunValuesCollection> Positions { get; set; }
       
    }
}
