/*
 * Contract for bounded shapes to report bounding boxes and a bounding sphere.
 */
using System;

namespace Vallerix.Math.Geometry
{
	public interface IFiniteObject
	{
		Box3d BoundingBox( Coord3d coord );
		Box3d MinimumBoundingBox { get; }
		Sphere BoundingSphere { get; }
	}
}
