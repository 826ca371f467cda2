/*
 * Builds the event response that reports a move, carrying the same optional R, tool A/B/C and
 * X/Y/Z values as the base XYZ response but tagged as an event rather than a command, and renders
 * them after the tag and a "# " separator.
 */
using System.Xml;	// Need to add reference to Xml object

namespace Vallerix.Cmm.Server.Interface
{
    using System.Globalization;

    /// <summary>
	/// Summary description for OnMoveReportEResponse.
	/// </summary>
	public class OnMoveReportEResponse : XYZResponse 
	{
		public OnMoveReportEResponse(int inTagNumber) : base (inTagNumber, tagIdType.EventTag, responseNameType.DataOnMoveReportE ) 
		{
			
		}

		/// <summary>
		/// Forwards all seven has-flags and seven values to the base unchanged, with the event tag
		/// type fixed; this class keeps no fields of its own.
		/// </summary>
		public OnMoveReportEResponse(	int		inTagNumber,
										bool	inHasR, 
										bool	inHasToolA,
										bool	inHasToolB,
										bool	inHasToolC,
										bool	inHasX,
										bool	inHasY,
										bool	inHasZ,
										double	inR, 
										double	inToolA,
										double	inToolB,
										double	inToolC,
										double	inX,
										double	inY,
										double	inZ
									) 
									: base(	inTagNumber, tagIdType.EventTag, responseNameType.DataOnMoveReportE,
											inHasR, inHasToolA, inHasToolB, inHasToolC, inHasX, inHasY, inHasZ, 
											inR, inToolA, inToolB, inToolC, inX, inY, inZ) 
		{
			
		}

		~OnMoveReportEResponse() {}

		protected override string getResponseStringT(string tagString)
		{
			NumberFormatInfo nfi = NumberFormatInfo.InvariantInfo;
            string retString = string.Format(nfi, "{0} # ", tagString);
			
			// All text after "# " comes from getResponseStringEnd, called here with false, whereas
			// the PtMeas event passes true.
			retString += getResponseStringEnd(false);

			return retString;
		}
	}
}
