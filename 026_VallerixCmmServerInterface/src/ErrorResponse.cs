/*
 * An error reply built from an error name, the method that caused it and an optional text
 * extension. The Tag overloads unpack the tag number and type and chain to the five-argument
 * constructor, which resolves the IppError. The properties and the get/set pairs reach the same
 * three fields. getResponseStringT writes the severity, number, causing method and text, and
 * appends the extension only when one is set.
 */
namespace Vallerix.Cmm.Server.Interface
{
    using System.Globalization;

    public class ErrorResponse : Response 
    {
        private IppError theError;
        private string errorCausingMethod;
        private string errorTextExtension;

        /// <summary>
        /// Uses the base parameterless constructor and leaves all three fields null, so Error must
        /// be assigned before the reply is formatted.
        /// </summary>
        public ErrorResponse():
            base()
        {
        }

        public ErrorResponse(Tag inTag, errorNameType inErrorName, string inErrorCausingMethod):
            this(inTag.getTagNumber(), inTag.getTagType(), inErrorName, inErrorCausingMethod)
        {
        }

        /// <summary>
        /// Passes null as the extension, which getResponseStringT treats as having no extension.
        /// </summary>
        public ErrorResponse(int inTagNumber, tagIdType inTagType, errorNameType inErrorName, string inErrorCausingMethod):
            this(inTagNumber, inTagType, inErrorName, inErrorCausingMethod, null)
        {
        }

        public ErrorResponse(Tag inTag, errorNameType inErrorName, string inErrorCausingMethod, string inErrorTextExtension) :
            this(inTag.getTagNumber(), inTag.getTagType(), inErrorName, inErrorCausingMethod, inErrorTextExtension)
        {
        }

        public ErrorResponse(int inTagNumber, tagIdType inTagType, errorNameType inErrorName, string inErrorCausingMethod, string inErrorTextExtension) :
            base(inTagNumber, inTagType, responseNameType.Error)
        {
            this.theError = IppError.getError(inErrorName);
            this.errorCausingMethod = inErrorCausingMethod;
            this.errorTextExtension = inErrorTextExtension;
        }

        ~ErrorResponse()
        {
        }

        public IppError Error 
        {
            get { return this.theError; }
            set { this.theError = value; }
        }

        public string CausingMethod 
        {
            get { return this.errorCausingMethod; }
            set { this.errorCausingMethod = value; }
        }

        public string TextExtension
        {
            get { return this.errorTextExtension; }
            set { this.errorTextExtension = value; }
        }


        public void setTheError(IppError inTheError)
        {
            this.theError = inTheError;
        }

        public void setCausingMethod(string inErrorCausingMethod)
        {
            this.errorCausingMethod = inErrorCausingMethod;
        }

        public void setTextExtension(string inErrorTextExtension)
        {
            this.errorTextExtension = inErrorTextExtension;
        }

        public IppError getTheError()
        {
            return this.theError;
        }

        public string getCausingMethod()
        {
            return this.errorCausingMethod;
        }

        public string getTextExtension()
        {
            return this.errorTextExtension;
        }

        protected override string getResponseStringT(string tagString)
        {
            // Leaves off the closing quote of the message text so the extension can be added
            // inside the same quoted string. For example, severity 1, number 7 and method GoTo
            // give tag ! Error(1, 0007, "GoTo", "text at this point.
            string retStr = string.Format(NumberFormatInfo.InvariantInfo, "{0} ! Error({1:d1}, {2:d4}, \"{3}\", \"{4}", new object[] { tagString, this.theError.getSeverity(), this.theError.getNumber(), this.errorCausingMethod, this.theError.getText() });
            if (this.errorTextExtension != null)
            {
                // With the extension abc, the result ends in "text: abc") once the closing quote
                // and parenthesis are added below.
                retStr = retStr + string.Format(": {0}", this.errorTextExtension);
            }
            return (retStr + "\")");
        }
    }
}
