/*
 * A reply naming the machine class. The name is filtered, and any name that is not accepted is
 * stored and written as an empty string.
 */
namespace Vallerix.Cmm.Server.Interface
{
    using System;
    using System.Globalization;

    public class GetMachineClassResponse : Response
    {
        private string className = "";

        public GetMachineClassResponse(int inTagNumber)
            : base(inTagNumber, tagIdType.CommandTag, responseNameType.DataGetMachineClass)
        {
            this.className = "";
        }

        public GetMachineClassResponse(int inTagNumber, string inClassName)
            : base(inTagNumber, tagIdType.CommandTag, responseNameType.DataGetMachineClass)
        {
            // Accepts any name that begins with CartCMM, such as CartCMMWithRotaryTable. A null
            // name throws here because StartsWith is called on it.
            if (inClassName.StartsWith("CartCMM"))
            {
                this.className = inClassName;
            }
            else
            {
                this.className = "";
            }
        }

        ~GetMachineClassResponse()
        {
        }

        public string setClassName(string inClassName)
        {
            // Only the two exact names pass this check. Anything else, including null, clears the
            // name, and the stored value is returned to the caller.
            if ((string.Compare(inClassName, "CartCMM") == 0) || (string.Compare(inClassName, "CartCMMWithRotaryTable") == 0))
            {
                this.className = inClassName;
            }
            else
            {
                this.className = "";
            }
            return this.className;
        }

        public string getClassName()
        {
            return this.className;
        }

        protected override string getResponseStringT(string tagString)
        {
            // A name that was not accepted renders as GetMachineClass("").
            return string.Format(NumberFormatInfo.InvariantInfo, "{0} # GetMachineClass(\"{1}\")", new object[] { tagString, this.className });
        }
    }
}
