/*
 * Holds a spherical location as two angles, theta and phi.
 */
using System;

namespace Vallerix.Math.Geometry.PathPlanning
{
    public struct SphericalCoordinateLocation
    {
        public double theta,phi;
    }
}
