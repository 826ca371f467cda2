/*
 * Base class for path point factories. It holds the path kind and the calibration tool, plus the
 * touchDistance and moveDistance that subclasses such as TCircularPointsFactory use to place
 * points.
 */
using System;
using Vallerix.Cmm.Server.Calibration;

namespace Vallerix.Math.Geometry.PathPlanning
{
    public class TPointsFactory
    {
        protected TDirection FixedPrimary = new TDirection(0, 0, 1);
        protected TDirection FixedSecondary = new TDirection(1, 0, 0);
        protected TDirection FixedExternal = new TDirection( 0,1, 0);
        
        /// <summary>
        /// Fraction of moveDistance used as the chordal tolerance when no explicit maximum is set.
        /// </summary>
        protected const double MaxCordalPerc = 0.1;

        protected double touchDistance;
        protected double moveDistance;

        TCalibrationTool FTool;
        TPathKind FPathKind;

        public TPathKind PathKind
        {
            get { return FPathKind; }
            set { FPathKind = value; }
        }

        public TCalibrationTool Tool
        {
            get { return FTool; }
            set { FTool = value;}
        }

        public TPointsFactory()
        { }
    }
}
