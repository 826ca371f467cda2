/*
 * Builds the SetProp event line sent with the fixed tag E0000: up to four key names joined by
 * dots, followed by the property value in parentheses. Keys and value come from the constructor or
 * the setters, and the text is assembled only when the response string is requested.
 */
using System.Xml;	// Need to add reference to Xml object

namespace Vallerix.Cmm.Server.Interface
{
    using System.Globalization;

    public class SetPropEResponse : Response
    {
        otherKeyType key1;
        otherKeyType key2;
        otherKeyType key3;
        otherKeyType key4;
        double propertyValue;

        public SetPropEResponse() : base(0, tagIdType.EventTag, responseNameType.DataSetPropE) 
        {}

        public SetPropEResponse(otherKeyType inKey1, otherKeyType inKey2, otherKeyType inKey3, otherKeyType inKey4, double inPropertyValue) : base(0, tagIdType.EventTag, responseNameType.DataSetPropE)
        {
            propertyValue = inPropertyValue;
            key1 = inKey1;
            key2 = inKey2;
            key3 = inKey3;
            key4 = inKey4;
        }

        ~SetPropEResponse()
        {
        }

        //////////////////////////////////////////

        public void setKey1(otherKeyType inKey1) {key1 = inKey1;}
        public void setKey2(otherKeyType inKey2) {key2 = inKey2;}
        public void setKey3(otherKeyType inKey3) {key3 = inKey3;}
        public void setKey4(otherKeyType inKey4) {key4 = inKey4;}

        public void setPropertyValue(double inPropertyValue) {propertyValue = inPropertyValue;}

        ///////////////////////////

        private otherKeyType getKey1() {return key1;}
        private otherKeyType getKey2() {return key2;}
        private otherKeyType getKey3() {return key3;}
        private otherKeyType getKey4() {return key4;}

        public double getPropertyValue() { return propertyValue;}


        protected override string getResponseStringT(string tagString)
		{
			NumberFormatInfo nfi = NumberFormatInfo.InvariantInfo;
			// The tagString argument is not used here. The first three keys are printed whatever
			// they hold, while the fourth is left out when it is noneType; for key strings k1, k2,
			// k3 with noneType and a value of 2.5 the result is "E0000 #
			// SetProp(k1.k2.k3(2.500000))".
			string retString = string.Format(nfi, "E0000 # SetProp({0}.{1}.{2}", getKeyString(key1), getKeyString(key2), getKeyString(key3) );
            if (key4 != otherKeyType.noneType)
            {
			    retString += string.Format(nfi, ".{0}", getKeyString(key4));
            }
			// The two closing parentheses end both the value and the SetProp group.
			retString += string.Format(nfi, "({0:f6}))", propertyValue);

			return retString;
		}
	}
}
