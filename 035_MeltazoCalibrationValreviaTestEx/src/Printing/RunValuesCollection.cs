/*
 * Holds the value pairs of one indexed run, written under a BiDirectionalValuePair item name; the
 * constructor starts the list empty.
 */
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Meltazo.Calibration.Valrevia.TestExplorer.Printing
{
    public class RunValuesCollection
    {
        public RunValuesCollection()
        {
            Values = new List<BiDirectionalValuePair>();
        }

        public int Index { get; set; }

        [XmlArrayItem("BiDirectionalValuePair")]
        public List<BiDirectionalValuePair> Values { get; set; }
    }
}
