/*
 * An error data reply that looks up an IppError from an error name and writes that error's number
 * and text after the tag. The causing method is stored and can be read back, but it is not part of
 * the rendered text.
 */
namespace Vallerix.Cmm.Server.Interface
{
    using System.Globalization;

    public class ErrorDataResponse : Response
    {
        private IppError theError;
        private string errorCausingMethod;

        /// <summary>
        /// Leaves theError null, so setTheError must be called before getResponseStringT, which
        /// reads the error's number and text.
        /// </summary>
        public ErrorDataResponse(int inTagNumber, tagIdType inTagType) :
            base(inTagNumber, inTagType, responseNameType.DataError)
        {
        }

        public ErrorDataResponse(int inTagNumber, tagIdType inTagType, errorNameType inErrorName, string inErrorCausingMethod) :
            base(inTagNumber, inTagType, responseNameType.DataError)
        {
            this.theError = IppError.getError(inErrorName);
            this.errorCausingMethod = inErrorCausingMethod;
        }

        ~ErrorDataResponse()
        {
        }

        public void setTheError(IppError inTheError)
        {
            this.theError = inTheError;
        }

        public void setCausingMethod(string inErrorCausingMethod)
        {
            this.errorCausingMethod = inErrorCausingMethod;
        }

        private IppError getTheError()
        {
            return this.theError;
        }

        public string getCausingMethod()
        {
            return this.errorCausingMethod;
        }

        /// <summary>
        /// Pads the number to at least four digits, so 42 becomes 0042, and quotes the text, giving
        /// tag # 0042: "text".
        /// </summary>
        protected override string getResponseStringT(string tagString)
        {
            return string.Format(NumberFormatInfo.InvariantInfo, "{0} # {1:d4}: \"{2}\"", new object[] { tagString, this.theError.getNumber(), this.theError.getText() });
        }
    }
}
