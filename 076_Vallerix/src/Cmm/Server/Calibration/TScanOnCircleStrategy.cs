/*
 * Holds the parameters of a scan on a circle: start point, angle, step angle, touch side and
 * moving way.
 */
using Vallerix.Math.Geometry;

namespace Vallerix.Cmm.Server.Calibration
{
    public struct TScanOnCircleStrategy
    {
        public TLocation StartPoint;
        public double Angle;
        public TTouchSide TouchSide;
        public TMovingWay MovingWay;
        public double StepAngle;
    }
}
