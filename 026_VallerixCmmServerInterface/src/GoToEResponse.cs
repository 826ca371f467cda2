/*
 * An event reply reporting a GoTo position. It builds on XYZResponse for R, X, Y, Z and the tool
 * values, and adds an optional ER value and an IJK marker. The prefix is fixed at E0000 with tag
 * number 0, and the XYZ part of the text comes from getResponseStringEnd.
 */
namespace Vallerix.Cmm.Server.Interface
{
    using System.Globalization;

    public class GoToEResponse : XYZResponse
    {
        private bool hasER;
        private bool hasIJK;
        private double theER;

        /// <summary>
        /// Leaves every flag false, so the base part contributes no fields to the text.
        /// </summary>
        public GoToEResponse()
            :base(0, tagIdType.EventTag, responseNameType.DataGoToE)
        {
        }

        public GoToEResponse(bool inHasER, bool inHasIJK, bool inHasR, bool inHasToolA, bool inHasToolB, bool inHasToolC, bool inHasX, bool inHasY, bool inHasZ, double inTheER, double inR, double inToolA, double inToolB, double inToolC, double inX, double inY, double inZ) :
            base(0, tagIdType.EventTag, responseNameType.DataGoToE, inHasR, inHasToolA, inHasToolB, inHasToolC, inHasX, inHasY, inHasZ, inR, inToolA, inToolB, inToolC, inX, inY, inZ)
        {
            this.hasER = inHasER;
            this.hasIJK = inHasIJK;
            this.theER = inTheER;
        }
       
        ~GoToEResponse()
        {
        }

        public void setHasER(bool inHasER)
        {
            this.hasER = inHasER;
        }

        public void setHasIJK(bool inHasIJK)
        {
            this.hasIJK = inHasIJK;
        }

        public void setTheER(double inTheER)
        {
            this.theER = inTheER;
        }

        public bool getHasER()
        {
            return this.hasER;
        }

        public bool getHasIJK()
        {
            return this.hasIJK;
        }

        public double getTheER()
        {
            return this.theER;
        }

        protected override string getResponseStringT(string tagString)
        {
            // Does not use tagString; the fixed E0000 prefix is always written.
            string retStr = "E0000 # GoTo(";
            if (this.hasER)
            {
                retStr = retStr + string.Format(NumberFormatInfo.InvariantInfo, "ER({0:f5}), ", new object[] { this.theER });
            }
            if (this.hasIJK)
            {
                // Writes the literal IJK(0,0,0) whenever hasIJK is set, since no direction values
                // are stored.
                retStr = retStr + string.Format(NumberFormatInfo.InvariantInfo, "IJK(0,0,0), ", new object[0]);
            }
            // The true argument makes the base close the parenthesis after the last field. For
            // example, ER 0.5 with X 1 gives E0000 # GoTo(ER(0.50000), X(1.000000)).
            return (retStr + this.getResponseStringEnd(true));
        }
    }
}
