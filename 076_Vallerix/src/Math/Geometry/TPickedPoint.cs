/*
 * Location, direction and time stamp of a point, without an ID.
 */
using System;

namespace Vallerix.Math.Geometry
{
    /// @ingroup GrpGeom
    public struct TPickedPoint
    {
        public TLocation Location;

        public TDirection Direction;

        public double TimeStamp;
    }
}
