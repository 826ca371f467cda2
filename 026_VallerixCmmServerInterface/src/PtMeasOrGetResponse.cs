using System;
using System.Xml;	// Need to add reference to Xml object

namespace Vallerix.Cmm.Server.Interface
{
    using System;
    using System.Globalization;

    /// <summary>
    /// Reply to a point measurement or point get, sent under a command tag. An optional error
    /// radius and surface vector are written ahead of the values that XYZResponse supplies.
    /// </summary>
    public class PtMeasOrGetResponse : XYZResponse
    {
        private TargetVector theIJK = new TargetVector();
        private bool hasER;
        private bool hasIJK;
        private double theER;

        /// <summary>
        /// The casts select XYZResponse's operator, so the base part is compared first. The point
        /// fields are checked only if that succeeds.
        /// </summary>
        public static bool operator ==(PtMeasOrGetResponse a, PtMeasOrGetResponse b)	// equal is defined if all the variables are the same
        {
            if (((XYZResponse)a) != ((XYZResponse)b))
                return false;
            if ((object)a == null || (object)b == null)
                return (object)a == (object)b;
            // The ER value and IJK values are compared even when their flags are false. Two
            // replies that print the same text can still be unequal.
            return a.getHasER() == b.getHasER() &&
                   a.getHasIJK() == b.getHasIJK() &&
                   a.getTheER() == b.getTheER() &&
                   a.getI() == b.getI() &&
                   a.getJ() == b.getJ() &&
                   a.getK() == b.getK();
        }

        // abstract differences to operator !=
        public static bool operator !=(PtMeasOrGetResponse a, PtMeasOrGetResponse b)
        {
            return !(a == b);
        }

        // For an object to compare to
        public override bool Equals(Object obj)
        {	// if base does not think the parameter pair up then reject
            // Base equality must hold first. The as-cast then turns down any object that is not a
            // PtMeasOrGetResponse.
            if (!base.Equals(obj))
                return false;

            PtMeasOrGetResponse b = obj as PtMeasOrGetResponse;
            if ((object)b == null)
                return false;

            return getHasER() == b.getHasER() &&
                   getHasIJK() == b.getHasIJK() &&
                   getTheER() == b.getTheER() &&
                   getI() == b.getI() &&
                   getJ() == b.getJ() &&
                   getK() == b.getK();
        }

        // Compare one to another
        public bool Equals(PtMeasOrGetResponse b)
        {
            if (!base.Equals((XYZResponse)b))
                return false;

            return getHasER() == b.getHasER() &&
                   getHasIJK() == b.getHasIJK() &&
                   getTheER() == b.getTheER() &&
                   getI() == b.getI() &&
                   getJ() == b.getJ() &&
                   getK() == b.getK();
        }

        // allows use in hash table and dictionaries
        public override int GetHashCode()
        {
            // Only the base part feeds the hash. Objects equal here are also equal at the base, so
            // the extra fields need not take part.
            return base.GetHashCode();
        }

        /// <summary>
        /// constuctor
        /// </summary>
        /// <param name="inTagNumber">tag to identify the command</param>
        public PtMeasOrGetResponse(int inTagNumber) : base(inTagNumber, tagIdType.CommandTag, responseNameType.DataPtMeasOrGet) { }

        /// <summary>
        /// ER and IJK flags come first, then the base's flags. The values follow in that same
        /// order.
        /// </summary>
        public PtMeasOrGetResponse(	int		inTagNumber,	// to setup base object, always same
									bool	inHasER, 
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
			) 
			: base (inTagNumber, tagIdType.CommandTag, responseNameType.DataPtMeasOrGet, 
					inHasR, inHasToolA, inHasToolB, inHasToolC, inHasX, inHasY, inHasZ, 
					inR, inToolA, inToolB, inToolC, inX, inY, inZ )
		{
			// hasER and hasIJK only control what gets printed. theER and the vector are stored
			// whether or not their flags are set.
			hasER = inHasER;	// then setup abilities
			hasIJK = inHasIJK;
			theER = inTheER;
			theIJK.setValues(inI, inJ, inK);
		}

		~PtMeasOrGetResponse() {}

		////////////////////////////////////////
		// PtMeasOrGet response member functions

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
		/// formats string for the response
		/// </summary>
		/// <param name="tagString">string that specifies the tag</param>
		/// <returns>formated string with tag</returns>
		protected override string getResponseStringT(string tagString)
		{
			NumberFormatInfo nfi = NumberFormatInfo.InvariantInfo;
			string retString = string.Format(nfi, "{0} # ", tagString);
			// ER is written with 5 decimals and IJK with 9. Each is followed by ", " so the base
			// part can continue the list, e.g. "ER(0.01000),
			// IJK(0.000000000,0.000000000,1.000000000), ".
			if (hasER)
				retString += string.Format(nfi, "ER({0:f5}), ", theER);
			if (hasIJK)
				retString += string.Format(nfi, "IJK({0:f9},{1:f9},{2:f9}), ", getI(), getJ(), getK());
			// Passes false, as the move report does. PtMeasEResponse passes true.
			retString += getResponseStringEnd(false);

			return retString;
		}
	}
}
