/*
 * Reports whether the part is centered, as a command-tagged reply that writes its flag as 1 or 0.
 */
namespace Vallerix.Cmm.Server.Interface
{
    using System.Globalization;

    public class CenterPartResponse : Response
    {
        private bool centered;

        /// <summary>
        /// centered stays false until setCentered is called, so the reply renders CenterPart(0).
        /// </summary>
        public CenterPartResponse(int inTagNumber)
            : base(inTagNumber, tagIdType.CommandTag, responseNameType.DataCenterPart)
        {
        }

        public CenterPartResponse(int inTagNumber, bool inCentered)
            : base(inTagNumber, tagIdType.CommandTag, responseNameType.DataCenterPart)
        {
            this.centered = inCentered;
        }

        ~CenterPartResponse()
        {
        }

        public void setCentered(bool inCentered)
        {
            this.centered = inCentered;
        }

        public bool getCentered()
        {
            return this.centered;
        }

        /// <summary>
        /// Converts the bool to an int first because the d format needs an integer; true gives "tag
        /// # CenterPart(1)".
        /// </summary>
        protected override string getResponseStringT(string tagString)
        {
            return string.Format(NumberFormatInfo.InvariantInfo, "{0} # CenterPart({1:d})", new object[] { tagString, this.centered ? 1 : 0 });
        }
    }
}
