using System.Globalization;
using System.Xml;	// Need to add reference to Xml object

namespace Vallerix.Cmm.Server.Interface
{
    /// <summary>
    /// Reply to the IsUserEnabled query. It is always sent under a command tag.
    /// </summary>
    public class IsUserEnabledResponse : Response
    {
        bool enabled;

        public IsUserEnabledResponse(int inTagNumber) : base(inTagNumber, tagIdType.CommandTag, responseNameType.DataIsUserEnabled) { }

        public IsUserEnabledResponse(int inTagNumber, bool inEnabled) : base(inTagNumber, tagIdType.CommandTag, responseNameType.DataIsUserEnabled)
        {
            enabled = inEnabled;
        }

        ~IsUserEnabledResponse()
        {

        }
        /// <summary>
        /// set user enabled result
        /// </summary>
        /// <param name="inEnabled">whether the user is enabled</param>
        public void setEnabled(bool inEnabled)
        {
            enabled = inEnabled;
        }
        /// <summary>
        /// retrieve user enabled result
        /// </summary>
        /// <returns>true if the user is enabled</returns>
        public bool getEnabled()
        {
            return enabled;
        }
        protected override string getResponseStringT(string tagString)
        {
            NumberFormatInfo nfi = NumberFormatInfo.InvariantInfo;
            // The flag goes out as 1 or 0, never as True/False. An enabled user gives " #
            // IsUserEnabled(1)" after the tag.
            return string.Format(nfi, "{0} # IsUserEnabled({1:d})", tagString, enabled ? 1 : 0);
        }
    }
}
