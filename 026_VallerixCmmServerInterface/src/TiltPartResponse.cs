using System.Xml;	// Need to add reference to Xml object

namespace Vallerix.Cmm.Server.Interface
{
    using System.Globalization;

    /// <summary>
    /// Reply to the TiltPart command. It is always sent under a command tag.
    /// </summary>
    public class TiltPartResponse : Response
    {
        bool tilted;

        public TiltPartResponse(int inTagNumber) : base(inTagNumber, tagIdType.CommandTag, responseNameType.DataTiltPart) { }

        public TiltPartResponse(int inTagNumber, bool inTilted) : base(inTagNumber, tagIdType.CommandTag, responseNameType.DataTiltPart)
        {
            tilted = inTilted;
        }

        ~TiltPartResponse()
        {
        }
        /// <summary>
        /// set tilt part result
        /// </summary>
        /// <param name="inTilted">whether the part was tilted</param>
        public void setTilted(bool inTilted)
        {
            tilted = inTilted;
        }
        /// <summary>
        /// retrieve tilt part result
        /// </summary>
        /// <returns>true if the part was tilted</returns>
        public bool getTilted()
        {
            return tilted;
        }

        protected override string getResponseStringT(string tagString)
        {
            NumberFormatInfo nfi = NumberFormatInfo.InvariantInfo;
            // The flag goes out as 1 or 0, never as True/False. A tilted part gives " #
            // TiltPart(1)" after the tag.
            return string.Format(nfi, "{0} # TiltPart({1:d})", tagString, tilted ? 1 : 0);
        }
    }
}
