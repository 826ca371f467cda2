/*
 * A planned path point: a kind, a location and a direction, plus a velocity that the constructor
 * sets to zero. Empty gives a pkNull point with empty location and direction.
 * TTheoreticalPointArray is a plain list of these points, which the path factories build and the
 * executor walks.
 */
using System;
using System.Collections.Generic;

namespace Vallerix.Math.Geometry
{
    public struct TTheoreticalPoint
    {
        public TPointKind kind;
        public TLocation Location;
        public TDirection Direction;
        public double Velocity;

        public TTheoreticalPoint(TPointKind kind, TLocation location, TDirection direction)
        {
            this.kind = kind;
            Location = location;
            Direction = direction;
            Velocity = 0;
        }

        public static TTheoreticalPoint Empty()
        {
            return new TTheoreticalPoint(TPointKind.pkNull, TLocation.Empty(), TDirection.Empty());
        }

    }
    public class TTheoreticalPointArray : System.Collections.Generic.List<TTheoreticalPoint>
    { }

}
