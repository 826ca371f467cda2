/*
 * A reply for one property enumeration entry, holding a member name and its value type name. Both
 * are written as quoted strings after the command tag.
 */
namespace Vallerix.Cmm.Server.Interface
{
    using System.Globalization;

    public class EnumPropResponse : Response 
    {
        private string memberName;
        private string valueTypeName;

        /// <summary>
        /// Both names stay null until the setters run; string.Format writes a null argument as
        /// empty text, so the reply then shows two empty quoted strings.
        /// </summary>
        public EnumPropResponse(int inTagNumber)
            : base(inTagNumber, tagIdType.CommandTag, responseNameType.DataEnumProp)
        {
        }

        public EnumPropResponse(int inTagNumber, string inMemberName, string inValueTypeName)
            : base(inTagNumber, tagIdType.CommandTag, responseNameType.DataEnumProp)
        {
            this.memberName = inMemberName;
            this.valueTypeName = inValueTypeName;
        }

        ~EnumPropResponse()
        {
        }

        public void setMemberName(string inMemberName)
        {
            this.memberName = inMemberName;
        }

        public void setValueTypeName(string inValueTypeName)
        {
            this.valueTypeName = inValueTypeName;
        }

        public string getMemberName()
        {
            return this.memberName;
        }

        public string getValueTypeName()
        {
            return this.valueTypeName;
        }

        /// <summary>
        /// Inserts the names between quotes as they are, separated by a comma. For example, member
        /// X with type Number gives tag # "X", "Number".
        /// </summary>
        protected override string getResponseStringT(string tagString)
        {
            return string.Format(NumberFormatInfo.InvariantInfo, "{0} # \"{1}\", \"{2}\"", new object[] { tagString, this.memberName, this.valueTypeName });
        }
    }
}
