using System.Xml;	// Need to add reference to Xml object

namespace Vallerix.Cmm.Server.Interface
{
    using System.Globalization;

    /// <summary>
    /// PtMeas event. It has the same fields as PtMeasOrGetResponse, but it is sent as an event with
    /// tag 0 and defines no equality members.
    /// </summary>
    public class PtMeasEResponse : XYZResponse
    {
        private TargetVector theIJK = new TargetVector();
        private bool hasER;
        private bool hasIJK;
        private double theER;

        /// <summary>
        /// Events always carry tag number 0.
        /// </summary>
        public PtMeasEResponse() : base(0, tagIdType.EventTag, responseNameType.DataPtMeasE)
        {

        }

        /// <summary>
        /// constructor for constructing the response
        /// </summary>
        /// <param name="inHasER">flag for error radius</param>
        /// <param name="inHasIJK">flag for surface vector</param>
        /// <param name="inHasR">flag for R</param>
        /// <param name="inHasToolA">flag for tool A</param>
        /// <param name="inHasToolB">flag for tool B</param>
        /// <param name="inHasToolC">flag for tool C</param>
        /// <param name="inHasX">flag for X</param>
        /// <param name="inHasY">flag for Y</param>
        /// <param name="inHasZ">flag for Z</param>
        /// <param name="inTheER">error radius</param>
        /// <param name="inI">surface vector I</param>
        /// <param name="inJ">surface vector J</param>
        /// <param name="inK">surface vector K</param>
        /// <param name="inR">R position</param>
        /// <param name="inToolA">tool A</param>
        /// <param name="inToolB">tool B</param>
        /// <param name="inToolC">tool C</param>
        /// <param name="inX">X position</param>
        /// <param name="inY">Y position</param>
        /// <param name="inZ">Z position</param>

        public PtMeasEResponse(	bool	inHasER, 
								bool	inHasIJK,
								bool	inHasR,
                                bool    inHasToolA,
                                bool    inHasToolB,
                                bool    inHasToolC,
								bool	inHasX,
								bool	inHasY,
								bool	inHasZ,
                                double	inTheER, 
								double	inI, 
								double	inJ, 
								double	inK,
								double	inR,
                                double  inToolA,
                                double  inToolB,
                                double  inToolC,
								double	inX,
								double	inY,
								double	inZ
			) : base(0, tagIdType.EventTag, responseNameType.DataPtMeasE, 
							inHasR, inHasToolA, inHasToolB, inHasToolC, inHasX, inHasY, inHasZ,
							inR, inToolA, inToolB, inToolC, inX, inY, inZ )
		{
			// The flags only decide what is printed. The ER value and vector are stored either
			// way.
			hasER = inHasER;
			hasIJK = inHasIJK;
			theER = inTheER;
			theIJK.setValues(inI, inJ, inK);
		}

		~PtMeasEResponse() {}

		////////////////////////////////////////
		// PtMeas response member functions

		/// <summary>
		/// set error radius flag
		/// </summary>
		/// <param name="inHasER">whether error radius is specified or not</param>
		public void setHasER(bool inHasER) { hasER = inHasER;}

		/// <summary>
		/// set IJK flag
		/// </summary>
		/// <param name="inHasIJK">whether IJK is specified or not</param>
		public void setHasIJK(bool inHasIJK) { hasIJK = inHasIJK;}

		/// <summary>
		/// set radius 
		/// </summary>
		/// <param name="inTheER">error radius</param>
		public void setTheER(double inTheER) { theER = inTheER;}
		
		/// <summary>
		/// set IJK
		/// </summary>
		/// <param name="inI">cosine relative to x axis</param>
		/// <param name="inJ">cosine relative to y axis</param>
		/// <param name="inK">cosine relative to z axis</param>
		public void setIJK(double inI, double inJ, double inK){ theIJK.setValues(inI, inJ, inK);}

		/// <summary>
		/// retrieve hasER flag
		/// </summary>
		/// <returns>whether the response contains an error radius</returns>
		public bool getHasER() { return hasER;}

		/// <summary>
		/// retrieve hasIJK flag
		/// </summary>
		/// <returns>whether the response contains a hasIJK vector</returns>
		public bool getHasIJK() { return hasIJK;}

		/// <summary>
		/// retrieve error radius
		/// </summary>
		/// <returns>error radius</returns>
		public double getTheER() { return theER;}

		/// <summary>
		/// get cosine of direction relative to x
		/// </summary>
		/// <returns>cosine relative to x</returns>
		public double getI() { return theIJK.getI();}

		/// <summary>
		/// get cosine of direction relative to y
		/// </summary>
		/// <returns>cosine relative to y</returns>
		public double getJ() { return theIJK.getJ();}

		/// <summary>
		/// get cosine of direction relative to z
		/// </summary>
		/// <returns>cosine relative to z</returns>
		public double getK() { return theIJK.getK();}
        
		/// <summary>
		/// Writes the fixed event tag E0000 and opens the "PtMeas(" list itself, without a tag
		/// string from the base class.
		/// </summary>
		protected override string getResponseStringT(string tagString)
		{
			NumberFormatInfo nfi = NumberFormatInfo.InvariantInfo;
            string retString = string.Format(nfi, "E0000 # PtMeas(");
			// Same layout as the command reply: ER with 5 decimals, IJK with 9, each followed by
			// ", ".
			if (hasER)
				retString += string.Format(nfi, "ER({0:f5}), ", theER);
			if (hasIJK)
				retString += string.Format(nfi, "IJK({0:f9},{1:f9},{2:f9}), ", getI(), getJ(), getK());
			// Passes true here. PtMeasOrGetResponse passes false.
			retString += getResponseStringEnd(true);

			return retString;
		}
	}
}
