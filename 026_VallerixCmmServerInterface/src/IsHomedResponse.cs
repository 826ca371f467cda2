using System.Globalization;
using System.Xml;	// Need to add reference to Xml object

namespace Vallerix.Cmm.Server.Interface
{
    /// <summary>
    /// Reply to the IsHomed query. It is always sent under a command tag.
    /// </summary>
    public class IsHomedResponse : Response
    {
        bool homed;

        public IsHomedResponse(int inTagNumber) : base(inTagNumber, tagIdType.CommandTag, responseNameType.DataIsHomed) { }

        public IsHomedResponse(int inTagNumber, bool inHomed) : base(inTagNumber, tagIdType.CommandTag, responseNameType.DataIsHomed)
        {
            homed = inHomed;
        }

        ~IsHomedResponse()
        {

        }
        /// <summary>
        /// set homed result
        /// </summary>
        /// <param name="inHomed">whether the machine is homed</param>
        public void setHomed(bool inHomed)
        {
            homed = inHomed;
        }
        /// <summary>
        /// retrieve homed result
        /// </summary>
        /// <returns>true if the machine is homed</returns>
        public bool getHomed()
        {
            return homed;
        }
        protected override string getResponseStringT(string tagString)
        {
            NumberFormatInfo nfi = NumberFormatInfo.InvariantInfo;
            // The flag goes out as 1 or 0, never as True/False. A homed machine gives " #
            // IsHomed(1)" after the tag.
            return string.Format(nfi, "{0} # IsHomed({1:d})", tagString, homed ? 1 : 0);
        }
    }
}
