/*
 * Contract for plane-like objects exposing a normal, an orientation flag and a Plane3d form.
 */
using System;

namespace Vallerix.Math.Geometry
{
	public interface IPlanarObject
	{
		Vector3d Normal { get; }
		bool IsOriented { get; }
		Plane3d ToPlane { get; }
	}
}
