using System.Xml;	// Need to add reference to Xml object

namespace Vallerix.Cmm.Server.Interface
{
    using System.Globalization;

    /// <summary>
	/// response object for the execution of the cmmCalibrate command
	/// </summary>
	public class CalibrateResponse : Response
	{
        /// <summary>
        /// Reply to calibration: a sigma value and a sphere center. Every field is always printed.
        /// </summary>
        double sigma;
        double sphereCenterX;
        double sphereCenterY;
        double sphereCenterZ;
		/// <summary>
		/// constructor - to set the base object, and inititalize members
		/// </summary>
		/// <param name="inTagNumber">tag to identify the command</param>

		public CalibrateResponse(int inTagNumber) : base(inTagNumber, tagIdType.CommandTag, responseNameType.DataCalibrate) {}

		/// <summary>
		/// constructor - to set the base object, as well as any response class members
		/// </summary>
		/// <param name="inTagNumber">tag to identify the command</param>
		public CalibrateResponse(int inTagNumber, double inSigma, double inSphereCenterX, double inSphereCenterY, double inSphereCenterZ) : this(inTagNumber)
		{
            sigma = inSigma;
            sphereCenterX = inSphereCenterX;
            sphereCenterY = inSphereCenterY;
            sphereCenterZ = inSphereCenterZ;
		}
		~CalibrateResponse(){}
		//////////////////////////////////////////
		// member functions
        /// <summary>
        /// set the sphere sigma
        /// </summary>
        /// <param name="inSigma">sphere sigma responce</param>
        public void setSigma (double inSigma)
		{
            sigma = inSigma;
		}

        /// <summary>
        /// set the sphere center
        /// </summary>
        /// <param name="inSphereCenterX">sphere center x responce</param>
        /// <param name="inSphereCenterY">sphere center y responce</param>
        /// <param name="inSphereCenterZ">sphere center z responce</param>
        public void setSphereCenter(double inSphereCenterX, double inSphereCenterY, double inSphereCenterZ)
		{
            sphereCenterX = inSphereCenterX;
            sphereCenterY = inSphereCenterY;
            sphereCenterZ = inSphereCenterZ;
		}

        /// <summary>
        /// retrieve sigma
        /// </summary>
        /// <returns>sphere sigma</returns>
        public double getSigma()
        {
            return sigma;
        }

        /// <summary>
        /// retrieve Sphere center
        /// </summary>
        /// <returns>center x</returns>
        public double getSphereCenterX()
		{
            return sphereCenterX;
		}

        /// <summary>
        /// retrieve Sphere center
        /// </summary>
        /// <returns>center y</returns>
        public double getSphereCenterY()
        {
            return sphereCenterY;
        }

        /// <summary>
        /// retrieve Sphere center
        /// </summary>
        /// <returns>center z</returns>
        public double getSphereCenterZ()
        {
            return sphereCenterZ;
        }

		/// <summary>
		/// gets the reponse string for the calibrate response
		/// </summary>
		protected override string getResponseStringT(string tagString)
		{
			NumberFormatInfo nfi = NumberFormatInfo.InvariantInfo;

            // Each value is written with 6 decimals, e.g. "Sigma(0.001200),
            // Sphere.Center(10.000000, 20.000000, 30.000000)".
            return string.Format(nfi, "{0} # Sigma({1:f6}), Sphere.Center({2:f6}, {3:f6}, {4:f6})",
                                    tagString, sigma, sphereCenterX, sphereCenterY, sphereCenterZ );
		}
	}
}
