/*
 * An event-tagged error status reply that writes a single flag as 1 or 0. Its text matches the
 * command-tagged GetErrStatusResponse; only the tag type differs.
 */
namespace Vallerix.Cmm.Server.Interface
{
    using System.Globalization;

    public class GetErrStatusEResponse : Response
    {
        private bool isErred;

        /// <summary>
        /// isErred starts false, so without a call to setIsErred the reply reads ErrStatus(0).
        /// </summary>
        public GetErrStatusEResponse(int inTagNumber):
            base(inTagNumber, tagIdType.EventTag, responseNameType.DataGetErrStatusE)
        {
        }

        public GetErrStatusEResponse(int inTagNumber, bool inIsErred):
            base(inTagNumber, tagIdType.EventTag, responseNameType.DataGetErrStatusE)
        {
            this.isErred = inIsErred;
        }

        ~GetErrStatusEResponse()
        {
        }

        public void setIsErred(bool inIsErred)
        {
            this.isErred = inIsErred;
        }

        public bool getIsErred()
        {
            return this.isErred;
        }

        /// <summary>
        /// Turns the bool into 1 or 0 before formatting because the d format needs an integer.
        /// </summary>
        protected override string getResponseStringT(string tagString)
        {
            return string.Format(NumberFormatInfo.InvariantInfo, "{0} # ErrStatus({1:d})", new object[] { tagString, this.isErred ? 1 : 0 });
        }
    }
}
