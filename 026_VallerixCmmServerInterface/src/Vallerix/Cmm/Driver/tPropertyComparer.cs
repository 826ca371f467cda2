using System.Collections.Generic;
using Vallerix.Cmm.Driver.Interface.v400;

namespace Vallerix.Cmm.Driver
{
	/// <summary>
	/// Orders property descriptions by name first and by Type second.
	/// </summary>
	public class tPropertyComparer : IComparer<tProperty>
	{
		public int Compare(tProperty x, tProperty y)
		{
			int rval;
			int lx = x.Name.Length;
			int ly = y.Name.Length;

			// When the names have equal length, the full names are compared, and Type breaks a
			// tie.
			if( lx == ly )
			{
				if( 0 == (rval = x.Name.CompareTo(y.Name)) )
					rval = x.Type.CompareTo( y.Type ); 
				return rval;
			}

			// When the lengths differ, only the shorter name's length is compared. So "Speed" and
			// "SpeedMax" match on that part, and the shorter name comes first.
			if( lx > ly )
			{
				if( 0 == (rval = x.Name.Substring(0, ly).CompareTo(y.Name)))
					rval = lx - ly; 
			}
			else
			{
				if( 0 == (rval = x.Name.CompareTo(y.Name.Substring(0, lx))))
					rval = lx - ly; 
			}

			return rval;
		}
	};
}
