/*
 * Two-valued flag for whether an axis repeats: No is 0 and Yes is 1.
 */
using System;

namespace Vallerix.Math.Geometry
{
	public enum AxisRepetition
	{
		No,
		Yes
	}
}
