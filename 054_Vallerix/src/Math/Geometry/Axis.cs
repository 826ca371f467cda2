/*
 * Names the three coordinate axes: X is 0, Y is 1 and Z is 2.
 */
using System;

namespace Vallerix.Math.Geometry
{
	public enum Axis
	{
		X,
		Y,
		Z
	}
}
