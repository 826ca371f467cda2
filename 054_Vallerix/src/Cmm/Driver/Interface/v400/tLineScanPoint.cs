using System;
using System.Runtime.InteropServices;

namespace Vallerix.Cmm.Driver.Interface.v400
{
	[StructLayout(LayoutKind.Sequential, Pack = 1), Guid("F53FB53C-1028-4BB1-9EA2-E707F056251E"), ComVisibleAttribute(true)]
	public struct tLineScanPoint
	{
		#region -----Declarations-----
		//the following two constants declare invalid floating point numbers, which are recognized by IsValid...
		const float MAX_NEGATIVE = (float)-3e28;
		// an implementation-dependent constant that measures the largest negative finite floating-point value.
		// .NET can only cope with the IEEE-754 32-bit floating point numbers which have a valid range of approximately -3.4 * 10^38 to 3.4 * 10^38
		// (when single-precision floating-point operations are implemented using extended internal precision)

		const float BAD_FLOAT = (float)-3.697314e28;
		#endregion

		//tLineScanPoint adds measurement information and timestamp to a point
		#region -----Public fields-----
		public float X;
		public float Y;
		#endregion

		public double TS;
		public int line;
		public UInt16 InfoData;
		public UInt16 InvalidationInfo;

		#region --------Methods--------
		/// <summary>
		/// Put the point into some recognizable invalid state, which will let pass IsValid test the following way:
		/// (X > MAX_NEGATIVE) AND (Y > MAX_NEGATIVE) SHOULD BE INVALID, PASSING THE TEST
		/// </summary>
		public void Invalidate()
		{
			// BAD_FLOAT (about -3.7e28) lies below MAX_NEGATIVE (-3e28), so IsValid then returns
			// false. TS, line and the flags stay unchanged.
			X = BAD_FLOAT;
			Y = BAD_FLOAT;
		}

		/// <summary>
		/// Test whether the point is valid or has been invalidated
		/// </summary>
		/// <returns>True if valid; False if not</returns>
		public bool IsValid()
		{
			// A NaN in X or Y also fails these comparisons and so counts as invalid.
			return ((X > MAX_NEGATIVE) && (Y > MAX_NEGATIVE));
		}
		#endregion
	}
}
