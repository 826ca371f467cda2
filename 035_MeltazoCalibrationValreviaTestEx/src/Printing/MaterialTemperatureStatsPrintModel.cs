/*
 * Holds three titled tables of statistics rows; each list serializes its rows inline as elements
 * named after the property, and all three lists stay null until a caller assigns them.
 */
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Meltazo.Calibration.Valrevia.TestExplorer.Printing
{
    public class MaterialTemperatureStatsPrintModel
    {


        [XmlElement(Type = typeof(StatsRowModel
            ))]
        public List<StatsRowModel> Table1 { get; set; }

        public string Table1Title { get; set; }

        [XmlElement(Type = typeof(StatsRowModel
            ))]
        public List<StatsRowModel> Table2 { get; set; }
        public string Table2Title { get; set; }

        [XmlElement(Type = typeof(StatsRowModel
            ))]
        public List<StatsRowModel> Table3 { get; set; }
        public string Table3Title { get; set; }
        
    }
}
