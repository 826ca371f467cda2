/*
 * A reply carrying a coordinate-system transformation: three offsets X0, Y0, Z0 and three further
 * values Theta, Psi, Phi. The values come from the full constructor or the setters, and
 * getResponseStringT writes them in constructor order.
 */
namespace Vallerix.Cmm.Server.Interface
{
    using System.Globalization;

    public class GetCsyTransformationResponse : Response
    {
        /// <summary>
        /// The three offsets are written with six decimals.
        /// </summary>
        private double X0;
        private double Y0;
        private double Z0;
        /// <summary>
        /// These three values are written with only two decimals, so 1.5 appears as 1.50.
        /// </summary>
        private double Theta;
        private double Psi;
        private double Phi;

        /// <summary>
        /// All six values stay 0.0, so the reply renders as six zeros until the setters run.
        /// </summary>
        public GetCsyTransformationResponse(int inTagNumber)
            : base(inTagNumber, tagIdType.CommandTag, responseNameType.DataGetCsyTransformation)
        {
        }

        public GetCsyTransformationResponse(int inTagNumber, double inX0, double inY0, double inZ0, double inTheta, double inPsi, double inPhi) 
            : base(inTagNumber, tagIdType.CommandTag, responseNameType.DataGetCsyTransformation)
        {
            this.X0 = inX0;
            this.Y0 = inY0;
            this.Z0 = inZ0;
            this.Theta = inTheta;
            this.Psi = inPsi;
            this.Phi = inPhi;
        }

        ~GetCsyTransformationResponse()
        {
        }

        public void setX0(double inX0)
        {
            this.X0 = inX0;
        }

        public void setY0(double inY0)
        {
            this.Y0 = inY0;
        }

        public void setZ0(double inZ0)
        {
            this.Z0 = inZ0;
        }

        public void setTheta(double inTheta)
        {
            this.Theta = inTheta;
        }

        public void setPsi(double inPsi)
        {
            this.Psi = inPsi;
        }

        public void setPhi(double inPhi)
        {
            this.Phi = inPhi;
        }

        public double getX0()
        {
            return this.X0;
        }

        public double getY0()
        {
            return this.Y0;
        }

        public double getZ0()
        {
            return this.Z0;
        }

        public double getTheta()
        {
            return this.Theta;
        }

        public double getPsi()
        {
            return this.Psi;
        }

        public double getPhi()
        {
            return this.Phi;
        }

        protected override string getResponseStringT(string tagString)
        {
            // Invariant formatting keeps '.' as the separator. For example, X0=10 and Theta=90
            // with the rest 0 gives tag # GetCsyTransformation(10.000000, 0.000000, 0.000000,
            // 90.00, 0.00, 0.00).
            return string.Format(NumberFormatInfo.InvariantInfo, "{0} # GetCsyTransformation({1:f6}, {2:f6}, {3:f6}, {4:f2}, {5:f2}, {6:f2})", new object[] { tagString, this.X0, this.Y0, this.Z0, this.Theta, this.Psi, this.Phi });
        }
    }
}
