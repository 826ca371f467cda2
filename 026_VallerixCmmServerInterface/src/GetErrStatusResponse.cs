/*
 * A command-tagged error status reply that writes a single flag as 1 or 0 inside ErrStatus(...).
 */
namespace Vallerix.Cmm.Server.Interface
{
    using System.Globalization;

    public class GetErrStatusResponse : Response
    {
        private bool isErred;

        /// <summary>
        /// isErred starts false until setIsErred is called, so the reply reads ErrStatus(0).
        /// </summary>
        public GetErrStatusResponse(int inTagNumber):
            base(inTagNumber, tagIdType.CommandTag, responseNameType.DataGetErrStatus)
        {
        }

        public GetErrStatusResponse(int inTagNumber, bool inIsErred) :
            base(inTagNumber, tagIdType.CommandTag, responseNameType.DataGetErrStatus)
        {
            this.isErred = inIsErred;
        }

        ~GetErrStatusResponse()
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
        /// Converts true to 1 and false to 0 because the d format requires an integer; true gives
        /// tag # ErrStatus(1).
        /// </summary>
        protected override string getResponseStringT(string tagString)
        {
            return string.Format(NumberFormatInfo.InvariantInfo, "{0} # ErrStatus({1:d})", new object[] { tagString, this.isErred ? 1 : 0 });
        }
    }
}
