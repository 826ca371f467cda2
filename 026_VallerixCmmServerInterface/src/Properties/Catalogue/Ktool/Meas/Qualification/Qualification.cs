/*
 * Qualification data for a measuring tool, adding a tip radius to the base qualification's flag,
 * date and offset.
 */
using System.Xml.Serialization;

namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.Meas.Qualification
{
    public class Qualification : Ktool.Qualification.Qualification
    {
        private double _tipradius;
        public double TipRadius
        {
            get { return _tipradius; }
            set { _tipradius = value; }
        }
    }
}
