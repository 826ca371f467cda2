using System.Linq;
using System.Xml.Serialization;

namespace Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.Qualification
{
    public class Qualification : Property
    {
        /// <summary>
        /// Chooses whether conversions use the calibrated values instead of the nominal ones.
        /// </summary>
        private bool _isqualified;
        /// <summary>
        /// Is the stylus centered in TCP, regardless of its characterisation
        /// </summary>
        public bool IsQualified
        {
            get { return _isqualified; }
            set { _isqualified = value; }
        }

        private string _date;
        /// <summary>
        /// Date format: dd-mmm-yyyy hh:mm:ss
        /// </summary>
        public string Date
        {
            get { return _date; }
            set { _date = value; }
        }

        /// <summary>
        /// Three components I, J, K; a shorter array assigned here makes conversion throw.
        /// </summary>
        private double[] _offset = new double[3];
        /// <summary>
        /// Tool offset from TCP
        /// </summary>
        public virtual double[] Offset
        {
            get { return _offset; }
            set
            {
                _offset = value;
            }
        }
    }
}
