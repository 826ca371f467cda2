/*
 * Selects between default and complete spherical point generation.
 */
using System;

namespace Vallerix.Math.Geometry.PathPlanning
{
    public enum SphericalCoordinatePointGenerationMode
    {
        Default,
        Complete
    }
}
