/*
 * Generates circular measuring paths. MoveAround turns a start direction around a plane normal by
 * a fixed rotation, places one touch or positioning point per step at a set radius and an optional
 * rising height, and fills the gaps between points with clearance arcs. The arc points come from
 * CircularClearance, which uses the step count and rotation that CircularClearanceStep finds by
 * splitting the arc until its chordal deviation drops under a tolerance. PathKind decides which
 * points are produced, and the distances come from the base class's touchDistance and
 * moveDistance.
 */
using System;
using System.Collections.Generic;
using Vallerix.Collections;

namespace Vallerix.Math.Geometry.PathPlanning
{
    /// <summary>
    /// Angle, touch side, moving way and chordal tolerance for a circular path. Empty defaults to a
    /// full 360 degrees counterclockwise, and MaxChordalError 0 makes MoveAround use a fraction of
    /// moveDistance instead.
    /// </summary>
    public struct TCircularSetting
    {
        public double Angle;
        public TTouchSide TouchSide;
        public TMovingWay MovingWay;
        public double MaxChordalError;

        public static TCircularSetting Empty()
        {
            TCircularSetting ret = new TCircularSetting();
            ret.Angle = 360;
            ret.TouchSide = TTouchSide.tsUndefined;
            ret.MovingWay = TMovingWay.mwCounterClockWise;
            ret.MaxChordalError = 0;
            return ret;
        }
    }

    public class TCircularPointsFactory : TPointsFactory
    {
        TCircularSetting FCircularSetting;

        public TCircularSetting CircularSetting
        {
            get { return FCircularSetting; }
            set { FCircularSetting = value; }
        }

       /// <summary>
       /// Same as the full overload with an empty end direction, so no closing arc or final
       /// positioning point is added.
       /// </summary>
       public TTheoreticalPointArray MoveAround(TLocation center, TDirection normalPlane, TDirection startDirection, int numberOfPoint, double angle, bool clockwise = true, double height = 0)
    {
        return MoveAround(center, normalPlane, startDirection, TDirection.Empty(), numberOfPoint, angle, clockwise, height);
    }

        /// <summary>
        /// Builds numberOfPoint evenly spaced points beginning at startDirection. Point i sits at
        /// the radius for its kind, is raised by hs * i along normalPlane, and has a direction
        /// pointing back toward the axis. The loop is a do-while, so at least one point is
        /// produced.
        /// </summary>
        public TTheoreticalPointArray MoveAround(TLocation center, TDirection normalPlane, TDirection startDirection, TDirection endDirection, int numberOfPoint, double angle, bool clockwise = true, double height = 0)
        {
            TTheoreticalPointArray rv = new TTheoreticalPointArray();
            TTheoreticalPointList rvs = new TTheoreticalPointList();
            TRotation rt;
            int i;
            int circularspace;
            // A full circle closes on itself, so n points need n steps, while an open arc needs n
            // - 1. Example: 4 points over 360 give 90 degrees per step; 4 points over 180 give 60
            // degrees per step, landing at 0, 60, 120 and 180.
            if (angle == 360)
                circularspace = numberOfPoint;
            else
                circularspace = numberOfPoint -1;
            // clockwise only selects the sign of the per-step angle passed to TRotation.
            if (clockwise)
                rt = new TRotation(normalPlane, angle / circularspace);
            else
                rt = new TRotation(normalPlane, -angle / circularspace);
            // Height gained per step. For example, height 6 over 4 points on a full circle gives
            // 1.5, so the points sit at 0, 1.5, 3 and 4.5.
            double hs = height / circularspace;
            
            TClearenceStep s;
            TDirection dir;
            double chordalError;
            // With MaxChordalError 0 the tolerance is 10 % of moveDistance, for example 1.0 when
            // moveDistance is 10.
            if (CircularSetting.MaxChordalError == 0)
                chordalError = moveDistance * MaxCordalPerc;
            else
                chordalError = CircularSetting.MaxChordalError;
            dir = startDirection;
            i = 0;
            do
            {
                switch (this.PathKind)
                {
                    case TPathKind.pkComplete:
                    case TPathKind.pkOnlyClearance:
                        // From the second point on, an arc at radius moveDistance links the
                        // previous point's outward direction (its stored direction negated) to the
                        // current one, starting at the previous point's height. pkOnlyMeasures
                        // never gets these arcs, and no kind gets them when moveDistance is not
                        // positive.
                        if (moveDistance > 0)
                            if (i > 0)
                            {
                                s = CircularClearanceStep(center, -rvs.Last.Direction, dir, moveDistance, chordalError, false);
                                rvs.AddRange(CircularClearance(center.Move(normalPlane, hs * (i - 1)), -rvs.Last.Direction, s, false, hs));
                            }
                        break;
                }
                switch (this.PathKind)
                {
                    case TPathKind.pkComplete:
                    case TPathKind.pkOnlyMeasures:
                        // Measuring paths place pre-touch points at touchDistance; clearance-only
                        // paths place positioning points at moveDistance instead.
                        rvs.Add(new TTheoreticalPoint(TPointKind.pkPreTouch, center.Move(dir, touchDistance).Move(normalPlane, hs * i), -dir));
                        break;
                    case TPathKind.pkOnlyClearance:
                        rvs.Add(new TTheoreticalPoint(TPointKind.pkPos, center.Move(dir, moveDistance).Move(normalPlane, hs * i), -dir));
                        break;
                }
                // The direction is rotated after the point is placed, so the first point uses
                // startDirection unchanged.
                dir = rt.Rotate(dir);
                i++;
            } while (i < numberOfPoint);
            // A non-empty end direction adds, for kinds that have clearance, an arc to it and a
            // final positioning point at moveDistance, raised one more height step to hs *
            // numberOfPoint.
            if (!endDirection.IsEmpty())
                switch (this.PathKind)
                {
                    case TPathKind.pkComplete:
                    case TPathKind.pkOnlyClearance:
                        if (moveDistance > 0)
                        {
                            s = CircularClearanceStep(center, -rvs.Last.Direction, endDirection, moveDistance, chordalError, false);
                            rvs.AddRange(CircularClearance(center.Move(normalPlane, hs * (numberOfPoint - 1)), -rvs.Last.Direction, s,false, hs));
                        }
                        rvs.Add(new TTheoreticalPoint(TPointKind.pkPos, center.Move(endDirection, moveDistance).Move(normalPlane, hs * numberOfPoint), -endDirection));
                        break;
                }
            
            rv.AddRange(rvs);
            return rv;
        }

        /// <summary>
        /// Returns the inner points of an arc: count - 1 points, each one rotation step further
        /// from startDirection, at radius moveDistance and lifted along the rotation's Z by hs per
        /// step, where hs = height / count. Example: Step 3 without includeLast gives count 3 and
        /// two points, at one third and two thirds of the arc and of the height; the arc's end is
        /// left out. includeLast adds one more step, which reaches the end.
        /// </summary>
        protected TTheoreticalPointArray CircularClearance(TLocation center, TDirection startDirection, TClearenceStep clearenceInfo, bool includeLast = false, double height = 0)
        {
           TTheoreticalPointArray rv = new TTheoreticalPointArray();
            int i;
            TDirection dir = startDirection;
            int count;
            if (!includeLast)
                count = clearenceInfo.Step;
            else
                count = clearenceInfo.Step + 1;
            dir = startDirection;
            double hs = height / (count);
            for (i = 0; i <= count - 2; i++)
            {
                dir = clearenceInfo.Rotation.Rotate(dir);
                TTheoreticalPoint tp = new TTheoreticalPoint(TPointKind.pkPos, center.Move(dir, moveDistance).Move(clearenceInfo.Rotation.Z, hs * (i+1)), -dir);
                rv.Add(tp);
            }
            return rv;
        }

        /// <summary>
        /// Uses the External product of the two directions as the plane normal.
        /// </summary>
        protected TClearenceStep CircularClearanceStep(TLocation center, TDirection startDirection, TDirection endDirection, double radius, double tolerance, bool includeEndDirection, double height=0 )
        {
            return CircularClearanceStep(center, startDirection.External(endDirection), startDirection, endDirection, radius, tolerance, includeEndDirection, height);
        }

        /// <summary>
        /// Finds the smallest number of equal steps for the arc from startDirection to
        /// endDirection, both projected onto the plane, such that one step's chord strays from the
        /// circle of the given radius by less than tolerance at its midpoint. The rotation axis is
        /// normalPlane or its negation, whichever agrees in sign with the External product of the
        /// projected directions.
        /// </summary>
        protected TClearenceStep CircularClearanceStep(TLocation center, TDirection normalPlane, TDirection startDirection, TDirection endDirection, double radius, double tolerance, bool includeEndDirection, double height=0)
        {
            TClearenceStep rv = new TClearenceStep();
            TDirection dp = startDirection.Projection(normalPlane);
            TDirection ds = endDirection.Projection(normalPlane);
            TDirection rn;
            double error;
            double a = SpaceUtils.abs(SpaceUtils.ExtractAngle(dp, ds));
            if (SpaceUtils.ScalarProduct(normalPlane, dp.External(ds)) < 0)
                rn = -normalPlane;
            else
                rn = normalPlane;
            TLocation point = center.Move(dp, radius);
            int i = 0;
            TRotation r;
            // Example with the center at the origin, radius 10, a 90-degree arc and tolerance 1:
            // one step puts the chord midpoint about 7.07 from the center, an error of 2.93; two
            // 45-degree steps put it about 9.24 away, an error of 0.76, so Step is 2.
            do
            {
                i++;
                r = new TRotation(rn, a / i);
                TLocation point1 = r.Rotate(point);
                TVector v = new TVector(point, point1);
                TLocation point2 = point.Move(v.Direction, v.Module / 2);
                double tempRay = new TVector(center, point2).Module;
                error = SpaceUtils.abs(radius - tempRay);
            } while (!(error < tolerance));
            if (includeEndDirection)
                i++;
            rv.Step = i;
            rv.Rotation = r;
            return rv;
        }
    }
}
