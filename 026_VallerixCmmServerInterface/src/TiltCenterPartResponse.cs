using System.Xml;	// Need to add reference to Xml object

namespace Vallerix.Cmm.Server.Interface
{
    using System.Globalization;

    /// <summary>
    /// Reply to the TiltCenterPart command. It is always sent under a command tag.
    /// </summary>
    public class TiltCenterPartResponse : Response
    {
        bool trued;

        public TiltCenterPartResponse(int inTagNumber) : base(inTagNumber, tagIdType.CommandTag, responseNameType.DataTiltCenterPart) { }

        public TiltCenterPartResponse(int inTagNumber, bool inTrued) : base(inTagNumber, tagIdType.CommandTag, responseNameType.DataTiltCenterPart)
        {
            trued = inTrued;
        }

        ~TiltCenterPartResponse()
        {
        }
        /// <summary>
        /// set tilt center part result
        /// </summary>
        /// <param name="inTrued">whether the part was trued</param>
        public void setTrued(bool inTrued)
        {
            trued = inTrued;
        }
        /// <summary>
        /// retrieve tilt center part result
        /// </summary>
        /// <returns>true if the part was trued</returns>
        public bool getTrued()
        {
            return trued;
        }

        protected override string getResponseStringT(string tagString)
        {
            NumberFormatInfo nfi = NumberFormatInfo.InvariantInfo;
            // The flag goes out as 1 or 0, never as True/False. A trued part gives " #
            // TiltCenterPart(1)" after the tag.
            return string.Format(nfi, "{0} # TiltCenterPart({1:d})", tagString, trued ? 1 : 0);
        }
    }
}
