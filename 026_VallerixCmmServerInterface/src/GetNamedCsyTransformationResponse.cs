/*
 * Adds a name to the coordinate-system transformation response. The origin and the three angles
 * stay in the base class and are read back through its getters when the reply line is written.
 */
namespace Vallerix.Cmm.Server.Interface
{
    using System.Globalization;

    /// <summary>
    /// Coordinate-system transformation that also carries a name.
    /// </summary>
    public class GetNamedCsyTransformationResponse : GetCsyTransformationResponse
    {
        private string CsyName;

        public GetNamedCsyTransformationResponse(int inTagNumber, string inName, double inX0, double inY0, double inZ0, double inTheta, double inPsi, double inPhi) 
            : base(inTagNumber, inX0, inY0, inZ0, inTheta, inPsi, inPhi)
        {
            this.CsyName = inName;
        }

        ~GetNamedCsyTransformationResponse()
        {
        }

        public void setName(string inName)
        {
            this.CsyName = inName;
        }

        public string getName()
        {
            return this.CsyName;
        }

        /// <summary>
        /// Writes the name in quotes ahead of the same numbers as the base.
        /// </summary>
        protected override string getResponseStringT(string tagString)
        {
            // The origin is written with six decimals and the angles with two, in invariant
            // culture so the decimal point is always a dot. A null name gives empty quotes.
            return string.Format(NumberFormatInfo.InvariantInfo, "{0} # GetNamedCsyTransformation(\"{1}\", {2:f6}, {3:f6}, {4:f6}, {5:f2}, {6:f2}, {7:f2})", new object[] { tagString, this.CsyName, this.getX0(), this.getY0(), this.getZ0(), this.getTheta(), this.getPsi(), this.getPhi() });
        }
    }
}
