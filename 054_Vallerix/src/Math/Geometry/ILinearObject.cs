/*
 * Contract for line-like objects exposing a direction, an orientation flag and a Line3d form.
 */
using System;

namespace Vallerix.Math.Geometry
{
	public interface ILinearObject
	{
		Vector3d Direction { get; }
		bool IsOriented { get; }
		Line3d ToLine { get; }
	}
}
