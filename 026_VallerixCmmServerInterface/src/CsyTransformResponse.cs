using System;
using System.Xml;	// Need to add reference to Xml object

namespace Vallerix.Cmm.Server.Interface
{
    using System;
    using System.Globalization;

    /// <summary>
    /// Reply to a coordinate system transform. It writes ID(context) ahead of the list that
    /// XYZResponse supplies.
    /// </summary>
    public class CsyTransformResponse : XYZResponse
    {
        int context;

        /// <summary>
        /// The casts select XYZResponse's operator, so the base part is compared first. The context
        /// is checked only if that succeeds.
        /// </summary>
        public static bool operator ==(CsyTransformResponse a, CsyTransformResponse b)	// equal is defined if all the variables are the same
        {
            if (((XYZResponse)a) != ((XYZResponse)b))
                return false;
            if ((object)a == null || (object)b == null)
                return ((object)a == (object)b);
            return (a.getContext() == b.getContext());
        }

        // abstract differences to operator !=
        public static bool operator !=(CsyTransformResponse a, CsyTransformResponse b)
        {
            return !(a == b);
        }

        // For an object to compare to
        public override bool Equals(Object obj)
        {	// if base does not think the parameter pair up then reject
            if (!base.Equals(obj))
                return false;

            CsyTransformResponse b = obj as CsyTransformResponse;
            if ((object)b == null)
                return false;

            return (getContext() == b.getContext());
        }

        // Compare one to another
        public bool Equals(CsyTransformResponse b)
        {
            if (!base.Equals((XYZResponse)b))
                return false;

            return (getContext() == b.getContext());
        }

        // allows use in hash table and dictionaries
        public override int GetHashCode()
        {
            // Only the base part feeds the hash. Objects equal here are also equal at the base.
            return base.GetHashCode();
        }

        /// <summary>
        /// constructor
        /// </summary>
        /// <param name="inTagNumber">tag number used to identify the command</param>
        public CsyTransformResponse(int inTagNumber) : base(inTagNumber, tagIdType.CommandTag, responseNameType.DataCsyTransform)
        { }

        public CsyTransformResponse(int inTagNumber,	// to setup base object, always same
								int		inContext,	// response class members
								bool	inHasR, 
                                bool    inHasToolA,
                                bool    inHasToolB,
                                bool    inHasToolC,
								bool	inHasX,
								bool	inHasY,
								bool	inHasZ,
								double	inR,
                                double  inToolA,
                                double  inToolB,
                                double  inToolC,
								double	inX,
								double	inY,
								double	inZ
			) : base(inTagNumber, tagIdType.CommandTag, responseNameType.DataCsyTransform, 
					inHasR, inHasToolA, inHasToolB, inHasToolC, inHasX, inHasY, inHasZ, 
					inR, inToolA, inToolB, inToolC, inX, inY, inZ )
		{
			context = inContext;
		}

		~CsyTransformResponse() { }

        /// <summary>
        /// sets the context id
        /// </summary>
        /// <param name="inContext">arbitrary id</param>
        public void setContext(int inContext)
        {
            context = inContext;
        }

        /// <summary>
        /// Returns the int context widened to double. Every int value converts exactly, so
        /// comparisons through this getter stay exact.
        /// </summary>
        public double getContext()
        {
            return context;
        }

        /// <summary>
        /// gets the reponse string for the response
        /// </summary>
        /// <param name="tagString">tag to identify the command</param>
        /// <returns>string representing the response to be sent back to the client</returns>
        protected override string getResponseStringT(string tagString)
        {
            string subRetStr = getResponseStringEnd(false);
            // When the base part is non-null it is joined with ", ". A null base part adds
            // nothing, because concatenating null leaves the left side as it is, giving "tag #
            // ID(3)".
            if (subRetStr != null)
                subRetStr = ", " + subRetStr;
            NumberFormatInfo nfi = NumberFormatInfo.InvariantInfo;

            // The int field is formatted here, not the getter. The "d" format throws
            // FormatException on a double.
            return string.Format(nfi, "{0} # ID({1:d})", tagString, context) + subRetStr;
        }
	}
}
