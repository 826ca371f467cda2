/*
 * Plain data holders for printing the compare view: one header record with application, image,
 * logo and date strings, plus one entry per plotted series giving its colour, name, zero point
 * offset position, and slope-removal method and averaging type as text.
 */
using System.Collections.Generic;
using System.Xml.Serialization;


namespace CompareModule.ViewModels
{
    public class CompareViewPrintModel
    {
        #region Properties
        public string ApplicationNameVersion { get; set; }
        public string ImagePath { get; set; }
        public string LblSeries { get; set; }
        public string LogoPath { get; set; }
        public string PrintDate { get; set; }

        /// <summary>
        /// XmlElement makes each series serialize as a repeated element directly under the parent
        /// rather than inside a wrapping list element.
        /// </summary>
        [XmlElement(Type = typeof(CompareViewSeries))]
        public List<CompareViewSeries> Series { get; set; }
        #endregion
    }

    public class CompareViewSeries
    {
        #region Properties
        public string HexColor { get; set; }
        public string Name { get; set; }
        public string ZPOPosition { get; set; }
        public string SlopeRemovalStatusMethodType { get; set; }
        public string SlopeRemovalStatusAvgType { get; set; }
        #endregion
    }
}
