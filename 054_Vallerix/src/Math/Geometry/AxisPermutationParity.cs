/*
 * Two-valued parity flag for axis permutations: Even is 0 and Odd is 1.
 */
using System;

namespace Vallerix.Math.Geometry
{
	public enum AxisPermutationParity
	{
		Even,
		Odd
	}
}
