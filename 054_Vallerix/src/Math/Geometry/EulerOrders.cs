/*
 * Numbers the 24 Euler axis orders: even values are static orders and odd values are rotating
 * ones.
 */
using System;

namespace Vallerix.Math.Geometry
{
	public enum EulerOrders
	{
		// Static
		XYZs = 0, 
		XYXs = 2, 
		XZYs = 4, 
		XZXs = 6, 
		YZXs = 8, 
		YZYs = 10, 
		YXZs = 12, 
		YXYs = 14, 
		ZXYs = 16, 
		ZXZs = 18, 
		ZYXs = 20, 
		ZYZs = 22,
		
		// Rotating
		ZYXr = 1,
		XYXr = 3,
		YZXr = 5,
		XZXr = 7,
		XZYr = 9,
		YZYr = 11,
		ZXYr = 13,
		YXYr = 15,
		YXZr = 17,
		ZXZr = 19,
		XYZr = 21,
		ZYZr = 23
	}
}
