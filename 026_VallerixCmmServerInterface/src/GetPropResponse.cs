/*
 * A reply listing property values: the ToString text of each OneProperty is joined with ", " after
 * the tag. The list can be created empty in the constructor, passed in, or replaced through Props.
 */
namespace Vallerix.Cmm.Server.Interface
{
    using System.Globalization;
    using System.Collections.Generic;

    public class GetPropResponse : Response
    {
        private List<OneProperty> props;


        public GetPropResponse(int inTagNumber, tagIdType inTagType):
            base(inTagNumber, inTagType, responseNameType.DataGetProp)
        {
            this.props = new List<OneProperty>();
        }

        public GetPropResponse(int inTagNumber, tagIdType inTagType, List<OneProperty> inProps) :
            base(inTagNumber, inTagType, responseNameType.DataGetProp)
        {
            // Keeps the caller's list reference, so later changes to that list show up in the
            // reply.
            this.props = inProps;
        }

        ~GetPropResponse()
        {
            this.props = null;
        }

        public List<OneProperty> Props
        {
            get { return this.props; }
            set { this.props = value; }
        }

        /// <summary>
        /// needComma puts a separator before every item except the first; with two properties a and
        /// b the result is tag # a, b. An empty list returns null instead of text, and a null Props
        /// fails at Count.
        /// </summary>
        protected override string getResponseStringT(string tagString)
        {
            bool needComma = false;
            string retStr = string.Format(NumberFormatInfo.InvariantInfo, "{0} # ", new object[] { tagString });
            if (this.props.Count > 0)
            {
                foreach (OneProperty aProp in this.props)
                {
                    if (needComma)
                    {
                        retStr += ", ";
                    }
                    retStr += aProp.ToString();
                    needComma = true;
                }
            }
            else
            {
                retStr = null;
            }
            return retStr;
        }

    }
}
