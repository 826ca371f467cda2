/*
 * Holds the settings for generating a circular point path: start and end directions, point count,
 * clearance distance and circular setting. Empty gives four points, zero clearance, empty
 * directions and default circular settings.
 */
using System;

namespace Vallerix.Math.Geometry.PathPlanning
{
    public struct TCircleGeneratorMode
    {
        public TDirection StartDirection;
        public TDirection EndDirection;
        public int NumberPoint;
        public double ClearanceDistance;
        public TCircularSetting CircularSetting;

        public static TCircleGeneratorMode Empty()
        {
            TCircleGeneratorMode ret = new TCircleGeneratorMode();
            ret.StartDirection = TDirection.Empty();
            ret.EndDirection = TDirection.Empty();
            ret.NumberPoint = 4;
            ret.ClearanceDistance = 0;
            ret.CircularSetting = TCircularSetting.Empty();
            return ret;
        }
    }
}
