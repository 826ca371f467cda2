/*
 * Carries one titled table of statistics rows; XmlElement on the list makes XmlSerializer write
 * each row as a repeated Table1 element with no wrapping element.
 */
using System.Collections.Generic;
using System.Xml.Serialization;

namespace Meltazo.Calibration.Valrevia.TestExplorer.Printing
{
    public class EnvironmentSensorStatsPrintModel
    {


        [XmlElement(Type = typeof(StatsRowModel
            ))]
        public List<StatsRowModel> Table1 { get; set; }

        public string Table1Title { get; set; }


        
    }
}
