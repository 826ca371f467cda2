/*
 * Holds one statistics row as a list of cell strings; XmlElement writes each cell as a repeated
 * FormattedValues element.
 */
using System;
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Meltazo.Calibration.Valrevia.TestExplorer.Printing
{
    public class StatsRowModel
    {
        public  StatsRowModel()
        {
            FormattedValues = new List<string>();
        }

        [XmlElement(Type = typeof(string))]
        public List<string> FormattedValues { get; set; }
    }
}
