/*
 * Builds the alignment data for one tool on a calibration sphere. The frame's Z axis points
 * against the tool's primary direction. When that direction comes within the avoidance zone of the
 * sphere's steam direction, the frame is turned away from it and csAvoidSteam is recorded. The
 * frame's transpose is stored as Reference, and the sphere's bounding sets a lower degree limit.
 */
using System;
using Vallerix.Math.Geometry;

namespace Vallerix.Cmm.Server.Calibration
{
    public struct TCalibrationSphereData
    {
        public TLocateSphereResult LearnedSphere;
        public int LowerDegreeLimit;
        public Vallerix.Math.Geometry.TCalibrationTool Tool;
        public Vallerix.Math.Geometry.TRotation Align;
        public Vallerix.Math.Geometry.TRotation Reference;
        public TCalibrationStates States;

        /// <summary>
        /// Every field gets a value first, so the struct is fully assigned before members of Align
        /// are written.
        /// </summary>
        public TCalibrationSphereData(Math.Geometry.TCalibrationTool tool, TCalibreSphere Calibre)
        {
            LearnedSphere = new TLocateSphereResult();
            LowerDegreeLimit = 0;
            Align = new Vallerix.Math.Geometry.TRotation();
            Reference = new Vallerix.Math.Geometry.TRotation();
            States = new TCalibrationStates();

            Tool = tool;
            double alignAngle = Math.Geometry.SpaceUtils.abs(Math.Geometry.SpaceUtils.ExtractAngle(tool.PrimaryDirection, Calibre.SteamDirection));
            // Example: with AvoidanceZone 10 the threshold is 100, so an angle of 120 takes the
            // plain branch and an angle of 95 takes the avoidance branch.
            if (alignAngle > 90 + Calibre.AvoidanceZone)
            {
                Align.Z = -tool.PrimaryDirection;
                Align.X = Align.Z.Normal();
                Align.Y = Align.Z.External(Align.X);
            }
            else
            {
                States.Include(TCalibrationState.csAvoidSteam);
                Align.Z = -tool.PrimaryDirection;
                Align.X = -Calibre.SteamDirection.Projection(Align.Z);
                Align.Y = Align.Z.External(Align.X);
                TRotation steamOffsetRot = new Vallerix.Math.Geometry.TRotation(Align.Z, 45);
                Align.X = steamOffsetRot.Rotate(Align.X);
                Align.Y = steamOffsetRot.Rotate(Align.Y);
                Align.Z = steamOffsetRot.Rotate(Align.Z);
            }
            // For an orthonormal frame the transpose is its inverse.
            Reference = Align.Transpose();


            // Example: radius 10 and bounding 5 give arctan(0.5), about 26.57 degrees, which
            // truncates to 26. A bounding of 0 or less, or one at least as large as the radius,
            // leaves the limit at 0.
            if (Calibre.Bounding > 0 && Calibre.Bounding < Calibre.Sphere.Radius)
            {
                this.LowerDegreeLimit = (int)Vallerix.Math.Geometry.SpaceUtils.trunc(Vallerix.Math.Geometry.SpaceUtils.RadToDeg(Math.Geometry.SpaceUtils.ArcTan((Calibre.Sphere.Radius - Calibre.Bounding) / Calibre.Sphere.Radius)));
            }
        }
    }
}
