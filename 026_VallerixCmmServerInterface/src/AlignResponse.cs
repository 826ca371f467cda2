/*
 * Holds one or two direction triples for an alignment reply and renders them after a command tag.
 * The has2 flag decides whether three or six values appear. The fields come from the full
 * constructor or the setters, and the text comes from getResponseStringT.
 */
namespace Vallerix.Cmm.Server.Interface
{
    using System.Globalization;
    
    public class AlignResponse : Response
    {
        /// <summary>
        /// The first triple is always written when the reply is rendered.
        /// </summary>
        private double i1;
        private double j1;
        private double k1;
        /// <summary>
        /// The second triple is written only when has2 is true; otherwise its values are kept but
        /// not shown.
        /// </summary>
        private double i2;
        private double j2;
        private double k2;
        private bool has2;

        /// <summary>
        /// Leaves all six components at 0.0 and has2 false, so until the setters run the reply
        /// renders as three zeros.
        /// </summary>
        public AlignResponse(int inTagNumber)
            : base(inTagNumber, tagIdType.CommandTag, responseNameType.DataAlign)
        {
        }

        public AlignResponse(int inTagNumber, double inI1, double inJ1, double inK1, double inI2, double inJ2, double inK2, bool inHas2)
            : base(inTagNumber, tagIdType.CommandTag, responseNameType.DataAlign)
        {
            this.i1 = inI1;
            this.j1 = inJ1;
            this.k1 = inK1;
            this.i2 = inI2;
            this.j2 = inJ2;
            this.k2 = inK2;
            this.has2 = inHas2;
        }

        ~AlignResponse()
        {
        }

        public void setI1(double inI1)
        {
            this.i1 = inI1;
        }

        public void setJ1(double inJ1)
        {
            this.j1 = inJ1;
        }

        public void setK1(double inK1)
        {
            this.k1 = inK1;
        }

        public void setI2(double inI2)
        {
            this.i2 = inI2;
        }

        public void setJ2(double inJ2)
        {
            this.j2 = inJ2;
        }

        public void setK2(double inK2)
        {
            this.k2 = inK2;
        }

        public void setHas2(bool inHas2)
        {
            this.has2 = inHas2;
        }

        public double getI1()
        {
            return this.i1;
        }

        public double getJ1()
        {
            return this.j1;
        }

        public double getK1()
        {
            return this.k1;
        }

        public double getI2()
        {
            return this.i2;
        }

        public double getJ2()
        {
            return this.j2;
        }

        public double getK2()
        {
            return this.k2;
        }

        public bool getHas2()
        {
            return this.has2;
        }

        /// <summary>
        /// Uses the invariant culture so the decimal point is always '.', with five decimals per
        /// value. For example, i1=0, j1=0, k1=1 without has2 gives "tag # (0.00000, 0.00000,
        /// 1.00000)". With has2, all six values appear in one parenthesised list.
        /// </summary>
        protected override string getResponseStringT(string tagString)
        {
            string retStr = "";
            if (this.has2)
            {
                retStr = retStr + string.Format(NumberFormatInfo.InvariantInfo, "{0} # ({1:f5}, {2:f5}, {3:f5}, {4:f5}, {5:f5}, {6:f5})", new object[] { tagString, this.i1, this.j1, this.k1, this.i2, this.j2, this.k2 });
            }
            else
            {
                retStr = retStr + string.Format(NumberFormatInfo.InvariantInfo, "{0} # ({1:f5}, {2:f5}, {3:f5})", new object[] { tagString, this.i1, this.j1, this.k1 });
            }
            return retStr;
        }
    }
}
