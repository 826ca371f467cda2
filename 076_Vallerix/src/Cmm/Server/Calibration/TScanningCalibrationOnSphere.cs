/*
 * Calibrates a scanning probe on a reference sphere: it moves the tip over the sphere through
 * machine delegates, collects scanned points, and fits deflection coefficients to them.
 * QualifyScanProbe calls QualifyComplete, which homes the probe, loads DefaultMatrix, seeds
 * CalibrationData from the calibre and then calls CalibrateDeflection. CalibrateDeflection runs
 * ExecuteFirstOrder, ExecuteSecondOrder and ExecuteThirdOrder once at MinDeflection and again at
 * MaxDeflection, and each phase scans out-and-back paths built by AppendReversedPath. The second
 * and third phases do not read the machine position: each starts its approach from the direction
 * where the phase before it ended, so the three must run in that order. CalculateDeflection fits
 * the points at orders 1 and 3, and QualifyComplete turns the fit into tip radius, offset and
 * scanning parameters. CalibrateScanProbe runs the inherited touch calibration through
 * CalibrateComplete, and static helpers rotate and convert coefficient tables.
 */
using Vallerix.Cmm.Driver.Interface;
using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Cmm.Server.Devices.Interface;
using Vallerix.Collections;
using Vallerix.Diagnostics;
using Vallerix.Math;
using Vallerix.Math.Geometry;
using Vallerix.Math.Geometry.PathPlanning;
using System;
using System.Collections.Generic;
using System.Threading;
using Vallerix.Cmm.Server.Process;

namespace Vallerix.Cmm.Server.Calibration
{
    using d_GoTo = Func<int, tCmcPosition, RETURN_CODE>;
    using d_PtMeas = Func<int, tCmcPosition, RETURN_CODE>;
    using d_ScanOnPoint = Func<int, tCmcPosition, RETURN_CODE>;
    using d_GoToOnCircle = Func<int, tCmcPosition, tCmcPosition, tCmcPosition, RETURN_CODE>;
    using d_EnableUser = Func<bool, bool, RETURN_CODE>;
    using d_SetMovesBufferLocked = Func<bool, RETURN_CODE>;
    using d_ScanOnCurve = Func<int, tScanCurve, RETURN_CODE>;
    using d_SetProp = Func<string, string, RETURN_CODE>;
    using d_Probe_SetDesiredDeflection = Func<double, RETURN_CODE>;
    using d_Probe_SetMinimumDeflectionForMeas = Func<double, RETURN_CODE>;
    using d_SetScanRetractDistance = Func<double, RETURN_CODE>;
    using d_Probe_SetCalibrationMatrix = Func<tMatrix, RETURN_CODE>;
    using d_Probe_SetZeroDeflectionProbePointsEnabled = Func<bool, RETURN_CODE>;

    /// <summary>
    /// Adds the two-deflection scanning run on top of TCustomCalibrationOnSphere. It reads members
    /// it does not declare, such as Calibre, FCalibre, CalibrationData, Executor, ApproachDistance,
    /// ShortestPath and MaxChordalErrorScanning, and these must be ready before any scan phase
    /// runs.
    /// </summary>
    public class TScanningCalibrationOnSphere : TCustomCalibrationOnSphere
    {
        /// <summary>
        /// First-pass target deflection: CalibrateDeflection sets it as the desired deflection and
        /// adds it to ApproachDistance to get the scan retract distance.
        /// </summary>
        private double FMinDeflection;
        /// <summary>
        /// Second-pass target deflection, used in the same two ways as FMinDeflection once the
        /// first pass and the move back to the calibre position have succeeded.
        /// </summary>
        private double FMaxDeflection;
        /// <summary>
        /// This field and FNominalDeflection are only stored and exposed through their properties;
        /// no method of this class reads them.
        /// </summary>
        private double FMaxDeflectionAllowed;
        private double FNominalDeflection;
        /// <summary>
        /// Coefficient table sent to the probe as its calibration matrix, through ConvertToTMatrix,
        /// at the start of CalibrateComplete and QualifyComplete; only rows 1 to 3 reach the probe.
        /// </summary>
        private tPolynomialCoefficients FMatrix;

        public TScanningCalibrationOnSphere(tPolynomialCoefficients matrix) : base()
        {
            // Kept as given; it is converted only when a calibration starts.
            FMatrix = matrix;
        }

        public double MinDeflection { get => FMinDeflection; set => FMinDeflection = value; }
        public double MaxDeflection { get => FMaxDeflection; set => FMaxDeflection = value; }
        public double MaxDeflectionAllowed { get => FMaxDeflectionAllowed; set => FMaxDeflectionAllowed = value; }
        public double NominalDeflection { get => FNominalDeflection; set => FNominalDeflection = value; }
        public tPolynomialCoefficients DefaultMatrix { get => FMatrix; set => FMatrix = value; }

        /// <summary>
        /// Returns default(TRotation). It does not read DefaultMatrix or any field.
        /// </summary>
        public static TRotation GetDefaultMatrix()
        {
            return default(TRotation);
        }

        /// <summary>
        /// Converts the table to a rotation, turns it by alignment.A about the axis
        /// TDirection.External gives for the mount's primary and secondary directions, then by
        /// -alignment.B about the primary direction, and returns the transposed result as
        /// coefficients. Each new rotation multiplies from the left, so the A turn applies before
        /// the B turn.
        /// </summary>
        public static tPolynomialCoefficients RotateMatrix(tPolynomialCoefficients inMatrix, tProbeMount mount, tAlignment alignment)
        {
            TRotation rot = SpaceUtils.ConverMachineCoefficientsToRotation(inMatrix);

            TDirection dirA = new TDirection(mount.PrimaryDirection.I, mount.PrimaryDirection.J, mount.PrimaryDirection.K);
            TDirection dirB = new TDirection(mount.SecondaryDirection.I, mount.SecondaryDirection.J, mount.SecondaryDirection.K);
            // Axis for the A angle. CalculateTipDirection builds the same axis the same way, so
            // tip directions and rotated tables stay consistent.
            TDirection dirC = TDirection.External(dirA, dirB);

            TRotation rot1 = new TRotation(dirC, alignment.A);
            rot = rot1.Product(rot);
            // B is applied with its sign flipped, about the primary direction, as in
            // CalculateTipDirection.
            rot1 = new TRotation(dirA, -alignment.B);
            rot = rot1.Product(rot);

            // The transpose of a rotation matrix is its inverse, so the returned table maps the
            // opposite way to the product built above.
            rot = rot.Transpose();
            return SpaceUtils.ConvertRotationToMachineCoefficients(rot);
        }

        /// <summary>
        /// Same conversion with a ready rotation: rotation multiplies the converted input from the
        /// left, and the transposed product is returned.
        /// </summary>
        public static tPolynomialCoefficients RotateMatrix(tPolynomialCoefficients inMatrix, TRotation rotation)
        {
            TRotation rot = SpaceUtils.ConverMachineCoefficientsToRotation(inMatrix);
            var outRotation = TRotation.Product(rotation, rot);
            outRotation = outRotation.Transpose();
            return SpaceUtils.ConvertRotationToMachineCoefficients(outRotation);
        }

        /// <summary>
        /// Turns a home tip direction with the same two rotations RotateMatrix uses: A about the
        /// External axis, then -B about the primary direction. Unlike RotateMatrix, the result is
        /// not transposed; it goes back as a plain vector.
        /// </summary>
        public static tVector CalculateTipDirection(tVector homeDirection, tProbeMount mount, tAlignment alignment)
        {
            tVector result;
            TDirection dirA = new TDirection(mount.PrimaryDirection.I, mount.PrimaryDirection.J, mount.PrimaryDirection.K);
            TDirection dirB = new TDirection(mount.SecondaryDirection.I, mount.SecondaryDirection.J, mount.SecondaryDirection.K);

            // homeDir starts from TDirection.Empty() and takes the three components as given;
            // nothing here normalises them.
            TDirection homeDir = TDirection.Empty();
            homeDir.i = homeDirection.I;
            homeDir.j = homeDirection.J;
            homeDir.k = homeDirection.K;

            TDirection dirC = TDirection.External(dirA, dirB);
            var rot = new TRotation(dirC, alignment.A);
            homeDir = rot.Rotate(homeDir);
            rot = new TRotation(dirA, -alignment.B);
            homeDir = rot.Rotate(homeDir);

            result = new tVector { I = homeDir.i, J = homeDir.j, K = homeDir.k };

            return result;
        }

        /// <summary>
        /// First scan phase. It moves from currentPosition to the scan start, scans a latitude
        /// circle at LowerDegreeLimit, then two great-circle arcs in the planes normal to Align.Y
        /// and Align.X, and each scan goes out and back. result returns only the scanned points;
        /// touches made during the approach moves go to tempResult and are dropped. On success the
        /// tip sits at the start of the last arc, and finalPosition holds a point off the sphere
        /// from there.
        /// </summary>
        private RETURN_CODE ExecuteFirstOrder(TCalibrationTool tool, double deflection, TLocation currentPosition, d_GoTo o_GoTo, d_PtMeas o_PtMeas, d_EnableUser o_EnableUser, 
                                              d_SetMovesBufferLocked o_SetMovesBufferLocked, d_ScanOnCurve o_ScanOnCurve, ref TLocation finalPosition, 
                                              ref Queue<TactileData> dataQ, ref TMeasuredPointArray result, CancellationToken ct)
        {
            // Cleared first, so a failure in the first approach move returns with result empty.
            result.Clear();
            TMeasuredPointList res = new TMeasuredPointList();

            // o_EnableUser is not part of this check; it is passed to ExecuteTouchPath as it is.
            if (o_GoTo == null || o_PtMeas == null || o_ScanOnCurve == null || o_SetMovesBufferLocked == null || dataQ == null)
            {
                Calibration.trace(true, "TScanningCalibrationOnSphere.ExecuteFirstOrder", "problem in event setup!");
                result = res.ToArray();
                return RETURN_CODE.CMM_ERROR;
            }

            TDirection nextDirT;
            TGeometricSphere sphereT = new TGeometricSphere();
            TGeometricCircle circleT1 = new TGeometricCircle(),
                circleT2 = new TGeometricCircle();
            TCircleGeneratorMode circlemodeT2 = TCircleGeneratorMode.Empty();
            TSphereGeneratorMode spheremodeT2 = TSphereGeneratorMode.Empty();
            TDirection tipDirection;
            TTheoreticalPointArray theoreticalPoints, reversedpTE;
            TPickedPointArray pickedPoints = new TPickedPointArray();
            TScanOnCurveStrategy scanOnCurveStrategy;
            scanOnCurveStrategy.Closed = false;
            scanOnCurveStrategy.UsedToolDirection = TToolDirection.tdUnused;
            // The planning sphere has the calibre's size, with its center at the calibre center
            // minus tool.Offset. Every path below is generated against this sphere.
            sphereT = Calibre.Sphere;
            sphereT.Center = FCalibre.Sphere.Center - tool.Offset;
            // Start of the latitude scan: Align.X turned about Align.Y by -LowerDegreeLimit. This
            // stays in the plane of Align.X and Align.Z, LowerDegreeLimit degrees off Align.X.
            nextDirT = TRotation.Rotate(CalibrationData.Align.X, new TRotation(CalibrationData.Align.Y, -CalibrationData.LowerDegreeLimit));
            if (CalibrationData.States.In(TCalibrationState.csAvoidSteam))
            {
                // With csAvoidSteam set, the start is also turned about Align.Z by AvoidanceZone -
                // 45 degrees. For example, an AvoidanceZone of 20 gives a turn of -25 degrees.
                nextDirT = TRotation.Rotate(nextDirT, new TRotation(CalibrationData.Align.Z, -45.0 + FCalibre.AvoidanceZone));
            }
            // The approach begins at the tip's real direction from the sphere center, taken from
            // currentPosition, so this phase does not depend on where an earlier phase ended.
            tipDirection = new TDirection(sphereT.Center, currentPosition);

            // Shortest path over the sphere from that direction to the scan start.
            // ExecuteTouchPath moves and touches along it, and any code other than NO_ERROR ends
            // the phase.
            theoreticalPoints = TSpherePointsFactory.GenerateShortestPath(sphereT, tipDirection, nextDirT, ShortestPath, tool);
            TMeasuredPointList tempResult = new TMeasuredPointList();
            RETURN_CODE rc = Executor.ExecuteTouchPath(theoreticalPoints, ApproachDistance, o_GoTo, o_PtMeas, o_EnableUser, o_SetMovesBufferLocked, ref dataQ, ref tempResult, ct);
            if (rc != RETURN_CODE.NO_ERROR)
            {
                return rc;
            }

            // Circle of latitude: its center is raised along Align.Z by R·sin(limit) and its
            // radius is R·cos(limit). For R = 10 and a limit of 30, the center is 5 above the
            // sphere center and the radius is about 8.66. Only the radius is used, to size the
            // point spacing.
            circleT1.Center = sphereT.Center.Move(CalibrationData.Align.Z, sphereT.Radius * SpaceUtils.sin(SpaceUtils.DegToRad(CalibrationData.LowerDegreeLimit)));
            circleT1.Normal = CalibrationData.Align.Z;
            circleT1.Radius = sphereT.Radius * SpaceUtils.cos(SpaceUtils.DegToRad(CalibrationData.LowerDegreeLimit));
            // One section without the upper point, starting at nextDirT and running
            // counter-clockwise. TouchSide comes from the learned sphere, which QualifyComplete
            // sets to outside.
            spheremodeT2 = TSphereGeneratorMode.Empty();
            spheremodeT2.StartDirection = nextDirT;
            spheremodeT2.ClearanceDistance = ApproachDistance;
            // LowerDegree is a short, so the limit is truncated, for example 10.7 to 10, while
            // circleT1 above uses the full value.
            spheremodeT2.Limit.LowerDegree = (short)SpaceUtils.trunc(CalibrationData.LowerDegreeLimit);
            spheremodeT2.TakeUpperPoint = false;
            spheremodeT2.Sections = 1;
            spheremodeT2.UpperPointDirection = CalibrationData.Align.Z;
            // Without csAvoidSteam the arc is 359.99 degrees, just short of a full turn. With it,
            // the arc is 360 minus twice the AvoidanceZone; a zone of 20 gives 320 degrees.
            if (!CalibrationData.States.In(TCalibrationState.csAvoidSteam))
            {
                spheremodeT2.CircularSetting.Angle = 359.99;
            }
            else
            {
                spheremodeT2.CircularSetting.Angle = 360.0 - FCalibre.AvoidanceZone * 2;
            }
            spheremodeT2.CircularSetting.TouchSide = CalibrationData.LearnedSphere.Geometric.Side;
            spheremodeT2.CircularSetting.MovingWay = TMovingWay.mwCounterClockWise;
            spheremodeT2.CircularSetting.MaxChordalError = MaxChordalErrorScanning;
            // angleT is the step angle that keeps the chord error on circleT1 within
            // MaxChordalErrorScanning. The point count is the truncated number of steps plus one:
            // 359.99 / 2 = 179.995 truncates to 179, giving 180 points.
            double angleT = SpaceUtils.AngleFromChordalError(circleT1.Radius, MaxChordalErrorScanning);
            spheremodeT2.PointForSection = (int)SpaceUtils.trunc(spheremodeT2.CircularSetting.Angle / angleT) + 1;
            // Clearance is reset to 0 just before generation, so the ApproachDistance set a few
            // lines up is not the value Generate sees.
            spheremodeT2.ClearanceDistance = 0.0;
            reversedpTE = TSpherePointsFactory.Generate(sphereT, spheremodeT2, tool, TPathKind.pkOnlyClearance);

            //reversing the path
            reversedpTE = AppendReversedPath(reversedpTE);

            // Scans the out-and-back path. dataQ and pickedPoints are passed by ref, and
            // pickedPoints is converted right after each scan, before the next scan reuses it.
            rc = Executor.ScanOnCurve(reversedpTE, scanOnCurveStrategy, o_ScanOnCurve, ref dataQ, ref pickedPoints);
            if (rc != RETURN_CODE.NO_ERROR)
            {
                result = res.ToArray();
                return rc;
            }

            // tool.TipRadius is passed, but the converter does not read it, so locations are
            // stored as picked.
            res.AddRange(ConvertPickedPointsToMeasuredPoints(pickedPoints, tool.TipRadius));
            // Second scan: a great circle through the sphere center, in the plane normal to
            // Align.Y, running clockwise.
            circleT2.Center = sphereT.Center;
            circleT2.Diameter = sphereT.Diameter;
            circleT2.Normal = CalibrationData.Align.Y;
            circlemodeT2 = TCircleGeneratorMode.Empty();
            circlemodeT2.NumberPoint = 4;
            circlemodeT2.ClearanceDistance = ApproachDistance;
            circlemodeT2.CircularSetting.TouchSide = CalibrationData.LearnedSphere.Geometric.Side;
            circlemodeT2.CircularSetting.MaxChordalError = MaxChordalErrorScanning;
            // Starts at the latitude scan's unshifted start direction. Without csAvoidSteam, the
            // latitude scan also begins and ends there, so the tip is already in place.
            circlemodeT2.StartDirection = TRotation.Rotate(CalibrationData.Align.X, new TRotation(CalibrationData.Align.Y, -CalibrationData.LowerDegreeLimit));
            circlemodeT2.CircularSetting.MovingWay = TMovingWay.mwClockWise;
            // The span is a half circle less LowerDegreeLimit at each end; a limit of 10 gives 160
            // degrees.
            circlemodeT2.CircularSetting.Angle = 180 - CalibrationData.LowerDegreeLimit * 2;
            // As with the latitude scan, clearance is 0 when Generate runs.
            circlemodeT2.ClearanceDistance = 0;
            reversedpTE = TCirclePointsFactory.Generate(circleT2, circlemodeT2, tool, TPathKind.pkOnlyClearance);

            //reversing the path
            reversedpTE = AppendReversedPath(reversedpTE);

            rc = Executor.ScanOnCurve(reversedpTE, scanOnCurveStrategy, o_ScanOnCurve, ref dataQ, ref pickedPoints);
            if (rc != RETURN_CODE.NO_ERROR)
            {
                result = res.ToArray();
                return rc;
            }

            res.AddRange(ConvertPickedPointsToMeasuredPoints(pickedPoints, tool.TipRadius));

            circlemodeT2.ClearanceDistance = ApproachDistance;

            // Repositioning move to Align.Y turned about Align.X by LowerDegreeLimit, which is the
            // start of the last arc.
            nextDirT = TRotation.Rotate(CalibrationData.Align.X, new TRotation(CalibrationData.Align.Y, -CalibrationData.LowerDegreeLimit));
            tipDirection = TRotation.Rotate(CalibrationData.Align.Y, new TRotation(CalibrationData.Align.X, CalibrationData.LowerDegreeLimit));
            theoreticalPoints = TSpherePointsFactory.GenerateShortestPath(sphereT, nextDirT, tipDirection, ShortestPath, tool);
            // The vertical scan below runs only if this move succeeds.
            rc = Executor.ExecuteTouchPath(theoreticalPoints, ApproachDistance, o_GoTo, o_PtMeas, o_EnableUser, o_SetMovesBufferLocked, ref dataQ, ref tempResult, ct);
            if (rc != RETURN_CODE.NO_ERROR)
            {
                result = res.ToArray();
                return rc;
            }
            // Third scan: the same great circle, now in the plane normal to Align.X, running
            // counter-clockwise over the same 180 - 2·LowerDegreeLimit span.
            circleT2.Normal = CalibrationData.Align.X;
            circlemodeT2.StartDirection = tipDirection;
            circlemodeT2.CircularSetting.MovingWay = TMovingWay.mwCounterClockWise;
            circlemodeT2.CircularSetting.Angle = 180 - CalibrationData.LowerDegreeLimit * 2;
            circlemodeT2.ClearanceDistance = 0;
            reversedpTE = TCirclePointsFactory.Generate(circleT2, circlemodeT2, tool, TPathKind.pkOnlyClearance);

            //reversing the path
            reversedpTE = AppendReversedPath(reversedpTE);

            rc = Executor.ScanOnCurve(reversedpTE, scanOnCurveStrategy, o_ScanOnCurve, ref dataQ, ref pickedPoints);
            if (rc != RETURN_CODE.NO_ERROR)
            {
                result = res.ToArray();
                return rc;
            }

            res.AddRange(ConvertPickedPointsToMeasuredPoints(pickedPoints, tool.TipRadius));

            // AppendReversedPath makes the last point of the path the first generated point. The
            // retract point is that location moved along the negated point direction by
            // ApproachDistance plus deflection.
            finalPosition = CalculateRetractPointPosition(reversedpTE[reversedpTE.Count - 1].Location, 
                SpaceUtils.DirectionTocmmPOINT(-(reversedpTE[reversedpTE.Count - 1].Direction)), 
                ApproachDistance, deflection);
            result = res.ToArray();
            return RETURN_CODE.NO_ERROR;
        }

        /// <summary>
        /// Second scan phase: two great-circle arcs, in planes whose normals are (1,-1,0) and
        /// (1,1,0) rotated by CalibrationData.Reference, each scanned out and back. It reads no
        /// current position; its first move starts from the direction where ExecuteFirstOrder's
        /// last arc starts and ends, so it must follow that phase directly.
        /// </summary>
        private RETURN_CODE ExecuteSecondOrder(TCalibrationTool tool, double deflection, d_GoTo o_GoTo, d_PtMeas o_PtMeas, d_EnableUser o_EnableUser, 
                                               d_SetMovesBufferLocked o_SetMovesBufferLocked, d_ScanOnCurve o_ScanOnCurve, ref TLocation finalPosition, 
                                               ref Queue<TactileData> dataQ, ref TMeasuredPointArray result, CancellationToken ct)
        {
            #region SecondOrder ColedProbe-----------------------------------------------------------------------------

            // Cleared so a failed first move returns an empty list.
            result.Clear();
            RETURN_CODE rc;

            TMeasuredPointList res = new TMeasuredPointList();

            if (o_GoTo == null || o_PtMeas == null || o_ScanOnCurve == null || o_SetMovesBufferLocked == null || dataQ == null)
            {
                Calibration.trace(true, "TScanningCalibrationOnSphere.ExecuteSecondOrder", "problem in event setup!");
                result = res.ToArray();
                return RETURN_CODE.CMM_ERROR;
            }

            TDirection nextDirT;
            TGeometricSphere sphereT;
            TGeometricCircle circleT1;
            TCircleGeneratorMode circlemodeT1 = TCircleGeneratorMode.Empty();
            TTheoreticalPointArray theoreticalPoints, reversedpTE;
            TPickedPointArray pickedPoints = new TPickedPointArray();
            TScanOnCurveStrategy scanOnCurveStrategy;
            scanOnCurveStrategy.Closed = false;
            scanOnCurveStrategy.UsedToolDirection = TToolDirection.tdUnused;
            sphereT = Calibre.Sphere;
            sphereT.Center = FCalibre.Sphere.Center - tool.Offset;
            circlemodeT1.ClearanceDistance = ApproachDistance;
            // Align.Y turned about Align.X by LowerDegreeLimit is exactly the end direction of the
            // first phase; turning it by -45 degrees about Align.Z gives the first diagonal arc's
            // start.
            TDirection tempdirT = TRotation.Rotate(CalibrationData.Align.Y, new TRotation(CalibrationData.Align.X, CalibrationData.LowerDegreeLimit));
            nextDirT = TRotation.Rotate(tempdirT, new TRotation(CalibrationData.Align.Z, -45.0));
            theoreticalPoints = TSpherePointsFactory.GenerateShortestPath(sphereT, tempdirT, nextDirT, ShortestPath, tool);
            TMeasuredPointList tempResult = new TMeasuredPointList();
            rc = Executor.ExecuteTouchPath(theoreticalPoints, ApproachDistance, o_GoTo, o_PtMeas, o_EnableUser, o_SetMovesBufferLocked, ref dataQ, ref tempResult, ct);
            if (rc != RETURN_CODE.NO_ERROR)
            {
                return rc;
            }

            circleT1.Center = sphereT.Center;
            circleT1.Diameter = sphereT.Diameter;
            // The plane normal is (1,-1,0) expressed through CalibrationData.Reference, a diagonal
            // between the reference X and Y axes.
            circleT1.Normal = CalibrationData.Reference.Rotate(new TDirection(1.0, -1.0, 0.0));
            circlemodeT1 = TCircleGeneratorMode.Empty();
            circlemodeT1.StartDirection = nextDirT;
            circlemodeT1.NumberPoint = 4;
            circlemodeT1.ClearanceDistance = ApproachDistance;
            // Same span rule as the first phase: 180 - 2·LowerDegreeLimit.
            circlemodeT1.CircularSetting.Angle = 180 - CalibrationData.LowerDegreeLimit * 2;
            circlemodeT1.CircularSetting.TouchSide = CalibrationData.LearnedSphere.Geometric.Side;
            circlemodeT1.CircularSetting.MovingWay = TMovingWay.mwCounterClockWise;
            circlemodeT1.CircularSetting.MaxChordalError = MaxChordalErrorScanning;
            circlemodeT1.ClearanceDistance = 0;
            reversedpTE = TCirclePointsFactory.Generate(circleT1, circlemodeT1, tool, TPathKind.pkOnlyClearance);

            //reversing the path
            reversedpTE = AppendReversedPath(reversedpTE);

            rc = Executor.ScanOnCurve(reversedpTE, scanOnCurveStrategy, o_ScanOnCurve, ref dataQ, ref pickedPoints);
            if (rc != RETURN_CODE.NO_ERROR)
            {
                result = res.ToArray();
                return rc;
            }

            res.AddRange(ConvertPickedPointsToMeasuredPoints(pickedPoints, tool.TipRadius));

            circlemodeT1.ClearanceDistance = ApproachDistance;
            // Turning the first diagonal start by +90 degrees about Align.Z gives the second
            // start, 45 degrees on the other side of the first phase's end direction.
            tempdirT = nextDirT;
            nextDirT = TRotation.Rotate(tempdirT, new TRotation(CalibrationData.Align.Z, 90.0));
            theoreticalPoints = TSpherePointsFactory.GenerateShortestPath(sphereT, tempdirT, nextDirT, ShortestPath, tool);
            rc = Executor.ExecuteTouchPath(theoreticalPoints, ApproachDistance, o_GoTo, o_PtMeas, o_EnableUser, o_SetMovesBufferLocked, ref dataQ, ref tempResult, ct);
            if (rc != RETURN_CODE.NO_ERROR)
            {
                result = res.ToArray();
                return rc;
            }

            // The second arc's plane normal is (1,1,0) under Reference, at right angles to the
            // first diagonal plane.
            circleT1.Normal = CalibrationData.Reference.Rotate(new TDirection(1.0, 1.0, 0.0));
            circlemodeT1.StartDirection = nextDirT;
            // With csAvoidSteam, the far end is cut back by the larger of LowerDegreeLimit and
            // AvoidanceZone. A limit of 10 with a zone of 25 gives 180 - 35 = 145 degrees; with a
            // zone of 5 it stays 160.
            if (!CalibrationData.States.In(TCalibrationState.csAvoidSteam))
            {
                circlemodeT1.CircularSetting.Angle = 180 - CalibrationData.LowerDegreeLimit * 2;
            }
            else
            {
                circlemodeT1.CircularSetting.Angle = 180.0 - (CalibrationData.LowerDegreeLimit + SpaceUtils.max(CalibrationData.LowerDegreeLimit, FCalibre.AvoidanceZone));
            }
            circlemodeT1.CircularSetting.MovingWay = TMovingWay.mwCounterClockWise;
            circlemodeT1.ClearanceDistance = 0;
            reversedpTE = TCirclePointsFactory.Generate(circleT1, circlemodeT1, tool, TPathKind.pkOnlyClearance);

            //reversing the path
            reversedpTE = AppendReversedPath(reversedpTE);

            rc = Executor.ScanOnCurve(reversedpTE, scanOnCurveStrategy, o_ScanOnCurve, ref dataQ, ref pickedPoints);
            if (rc != RETURN_CODE.NO_ERROR)
            {
                result = res.ToArray();
                return rc;
            }

            res.AddRange(ConvertPickedPointsToMeasuredPoints(pickedPoints, tool.TipRadius));

            // Retract point from the path's last point, which is the second arc's start, as in the
            // first phase.
            finalPosition = CalculateRetractPointPosition(reversedpTE[reversedpTE.Count - 1].Location, 
                SpaceUtils.DirectionTocmmPOINT(-(reversedpTE[reversedpTE.Count - 1].Direction)), 
                ApproachDistance, deflection);
            result = res.ToArray();
            return RETURN_CODE.NO_ERROR;

            #endregion SecondOrder ColedProbe-----------------------------------------------------------------------------
        }

        /// <summary>
        /// Third scan phase: one latitude scan at r degrees, clockwise from (-1,1,0) under
        /// Reference, out and back. It builds the scan path before moving because the approach
        /// target is that path's last point. Its approach starts at Align.Y turned by
        /// LowerDegreeLimit about Align.X and by 45 about Align.Z, the same direction the second
        /// phase ends at (-45 then +90). It does not clear result first; result is replaced on
        /// every return that passes the delegate check.
        /// </summary>
        private RETURN_CODE ExecuteThirdOrder(TCalibrationTool tool, double deflection, d_GoTo o_GoTo, d_PtMeas o_PtMeas, d_EnableUser o_EnableUser, 
                                              d_SetMovesBufferLocked o_SetMovesBufferLocked, d_ScanOnCurve o_ScanOnCurve, ref TLocation finalPosition, 
                                              ref Queue<TactileData> dataQ, ref TMeasuredPointArray result, CancellationToken ct)
        {
            RETURN_CODE rc;
            TMeasuredPointList res = new TMeasuredPointList();
            if (o_GoTo == null || o_PtMeas == null || o_ScanOnCurve == null || o_SetMovesBufferLocked == null || dataQ == null)
            {
                Calibration.trace(true, "TScanningCalibrationOnSphere.ExecuteThirdOrder", "problem in event setup!");
                result = res.ToArray();
                return RETURN_CODE.CMM_ERROR;
            }

            TGeometricSphere sphereT;
            TGeometricCircle circleT1 = new TGeometricCircle();
            TDirection nextDirT, tipDirection;
            TTheoreticalPointArray theoreticalPoints, reversedpTE;
            TSphereGeneratorMode spheremodeT2 = TSphereGeneratorMode.Empty();
            TPickedPointArray pickedPoints = new TPickedPointArray();
            TScanOnCurveStrategy scanOnCurveStrategy;
            scanOnCurveStrategy.Closed = false;
            scanOnCurveStrategy.UsedToolDirection = TToolDirection.tdUnused;
            double r;
            // r defaults to 30 degrees. Only when csAvoidSteam is not set can a larger
            // AvoidanceZone raise it: a zone of 40 gives r = 40, and a zone of 20 leaves 30.
            r = 30.0;
            if ((!CalibrationData.States.In(TCalibrationState.csAvoidSteam)) && (FCalibre.AvoidanceZone > r))
            {
                r = FCalibre.AvoidanceZone;
            }
            sphereT = Calibre.Sphere;
            sphereT.Center = FCalibre.Sphere.Center - tool.Offset;
            // Latitude circle at r. With R = 10 and r = 30, its center lies 5 along Align.Z and
            // its radius is about 8.66; only the radius is used, for point spacing.
            circleT1.Center = sphereT.Center.Move(CalibrationData.Align.Z, sphereT.Radius * SpaceUtils.sin(SpaceUtils.DegToRad(r)));
            circleT1.Normal = CalibrationData.Align.Z;
            circleT1.Radius = sphereT.Radius * SpaceUtils.cos(SpaceUtils.DegToRad(r));
            spheremodeT2 = TSphereGeneratorMode.Empty();
            spheremodeT2.StartDirection = CalibrationData.Reference.Rotate(new TDirection(-1.0, 1.0, 0.0));
            spheremodeT2.ClearanceDistance = ApproachDistance;
            // r is truncated to a short for LowerDegree, as in the first phase.
            spheremodeT2.Limit.LowerDegree = (short)SpaceUtils.trunc(r);
            spheremodeT2.TakeUpperPoint = false;
            spheremodeT2.Sections = 1;
            spheremodeT2.UpperPointDirection = CalibrationData.Align.Z;
            // A 359.99-degree turn whatever csAvoidSteam says, running clockwise, unlike the first
            // phase's counter-clockwise latitude scan.
            spheremodeT2.CircularSetting.Angle = 359.99;
            spheremodeT2.CircularSetting.TouchSide = CalibrationData.LearnedSphere.Geometric.Side;
            spheremodeT2.CircularSetting.MovingWay = TMovingWay.mwClockWise;
            spheremodeT2.CircularSetting.MaxChordalError = MaxChordalErrorScanning;
            double angleT = SpaceUtils.AngleFromChordalError(circleT1.Radius, MaxChordalErrorScanning);
            spheremodeT2.PointForSection = (int)SpaceUtils.trunc(spheremodeT2.CircularSetting.Angle / angleT) + 1;
            spheremodeT2.ClearanceDistance = 0.0;
            reversedpTE = TSpherePointsFactory.Generate(sphereT, spheremodeT2, tool, TPathKind.pkOnlyClearance);

            //reversing the path
            reversedpTE = AppendReversedPath(reversedpTE);

            nextDirT = TRotation.Rotate(CalibrationData.Align.Y, new TRotation(CalibrationData.Align.X, CalibrationData.LowerDegreeLimit));
            nextDirT = TRotation.Rotate(nextDirT, new TRotation(CalibrationData.Align.Z, 45.0));
            // The approach ends at the direction of the reversed path's last point, which is the
            // first generated point, so the scan starts where the tip arrives.
            tipDirection = new TDirection(sphereT.Center, reversedpTE[reversedpTE.Count - 1].Location);
            theoreticalPoints = TSpherePointsFactory.GenerateShortestPath(sphereT, nextDirT, tipDirection, ShortestPath, tool);
            TMeasuredPointList tempResult = new TMeasuredPointList();
            // A failed approach returns with result empty, since nothing has been added to res
            // yet.
            rc = Executor.ExecuteTouchPath(theoreticalPoints, ApproachDistance, o_GoTo, o_PtMeas, o_EnableUser, o_SetMovesBufferLocked, ref dataQ, ref tempResult, ct);
            if (rc != RETURN_CODE.NO_ERROR)
            {
                result = res.ToArray();
                return rc;
            }

            rc = Executor.ScanOnCurve(reversedpTE, scanOnCurveStrategy, o_ScanOnCurve, ref dataQ, ref pickedPoints);
            if (rc != RETURN_CODE.NO_ERROR)
            {
                result = res.ToArray();
                return rc;
            }

            res.AddRange(ConvertPickedPointsToMeasuredPoints(pickedPoints, tool.TipRadius));

            finalPosition = CalculateRetractPointPosition(reversedpTE[reversedpTE.Count - 1].Location, 
                SpaceUtils.DirectionTocmmPOINT(-(reversedpTE[reversedpTE.Count - 1].Direction)), 
                ApproachDistance, deflection);
            result = res.ToArray();
            return RETURN_CODE.NO_ERROR;
        }

        /// <summary>
        /// Moves location along normal by approachDist + deflection. For example, (0, 0, 10) with
        /// normal (0, 0, 1), approach 2 and deflection 0.3 gives (0, 0, 12.3). The normal is used
        /// unscaled, so its length multiplies the offset.
        /// </summary>
        private TLocation CalculateRetractPointPosition(TLocation location, tCmcPosition normal, double approachDist, double deflection)
        {
            TLocation tempLocation = new TLocation();
            tempLocation.x = location.x + normal.X * (approachDist + deflection);
            tempLocation.y = location.y + normal.Y * (approachDist + deflection);
            tempLocation.z = location.z + normal.Z * (approachDist + deflection);
            return tempLocation;
        }

        /// <summary>
        /// Runs the three scan phases twice, first at MinDeflection and then at MaxDeflection, then
        /// fits the points twice: order 1 on the first-phase points of both passes, and order 3 on
        /// all points. The probe's desired deflection and scan retract distance are changed for
        /// each pass. The finally block restores them from the value read at entry, whatever the
        /// outcome.
        /// </summary>
        protected virtual RETURN_CODE CalibrateDeflection(TCalibrationTool tool, tCmcPosition currPos, d_GoTo o_GoTo, d_GoToOnCircle o_GoToOnCircle, d_PtMeas o_PtMeas,
                                                          d_EnableUser o_EnableUser, d_SetMovesBufferLocked o_SetMovesBufferLocked, d_ScanOnCurve o_ScanOnCurve,
                                                          d_Probe_GetDesiredDeflection o_Probe_GetDesiredDeflection, d_Probe_GetActualDeflection o_Probe_GetActualDeflection,
                                                          d_Probe_SetDesiredDeflection o_Probe_SetDesiredDeflection, d_SetScanRetractDistance o_SetScanRetractDistance,
                                                          d_Meltazo_Optimize o_Meltazo_Optimize, ref Queue<TactileData> dataQ, ref TCalibrationOnSphereDeflectionResult result, CancellationToken ct)
        {
            result = new TCalibrationOnSphereDeflectionResult();

            // o_ScanOnCurve is not checked here, but each phase rejects a null one with CMM_ERROR.
            if (o_GoTo == null || o_PtMeas == null || o_Probe_GetDesiredDeflection == null || o_Probe_GetActualDeflection == null || o_Probe_SetDesiredDeflection == null || 
                o_SetScanRetractDistance == null || o_SetMovesBufferLocked == null || dataQ == null)
            {
                Calibration.trace(true, "TScanningCalibrationOnSphere.CalibrateDeflection", "problem in event setup!");
                // result has already been replaced by a fresh object when this returns.
                return RETURN_CODE.CMM_ERROR;
            }

            RETURN_CODE rc;

            // Built once from currPos; both first-phase calls get this entry position.
            TLocation currentPosition = new TLocation();
            currentPosition.x = currPos.X;
            currentPosition.y = currPos.Y;
            currentPosition.z = currPos.Z;

            double previousDeflection = 0.0;
            TLocation finalPosition = new TLocation();
            TMeasuredPointArray vecP1 = new TMeasuredPointArray(),
                vecP2 = new TMeasuredPointArray(),
                vecP3 = new TMeasuredPointArray();
            TMeasuredPointList res = new TMeasuredPointList(),
                res1 = new TMeasuredPointList(),
                res2 = new TMeasuredPointList();
            tDeflection deflection = new tDeflection();
            TOffset offset;

            TGeometricSphere sphereT;

            try
            {
                // Saved so the finally block can put the probe back to its starting desired
                // deflection.
                o_Probe_GetDesiredDeflection(ref previousDeflection);
                o_Probe_GetActualDeflection(ref deflection);

                // The actual deflection read now becomes the home offset passed to both fits and
                // is stored as HomeDeflection.
                offset = SpaceUtils.ProbeDeflectionToOffset(deflection);
                sphereT = Calibre.Sphere;
                sphereT.Center = FCalibre.Sphere.Center - tool.Offset;

                o_Probe_SetDesiredDeflection(MinDeflection);
                // The retract distance is ApproachDistance plus the target deflection; 2 and 0.3
                // give 2.3.
                o_SetScanRetractDistance(ApproachDistance + MinDeflection);

                rc = ExecuteFirstOrder(tool, MinDeflection, currentPosition, o_GoTo, o_PtMeas, o_EnableUser, o_SetMovesBufferLocked, o_ScanOnCurve, ref finalPosition, ref dataQ, 
                    ref vecP1, ct);
                if (rc != RETURN_CODE.NO_ERROR)
                {
                    return rc;
                }

                // Three accumulators: res gets only first-phase points, res1 gets first and
                // second, and res2 gets all three. Each pass appends, so res2 ends with the
                // min-deflection points followed by the max-deflection points.
                res.AddRange(vecP1);
                res1.AddRange(vecP1);
                res2.AddRange(vecP1);
                rc = ExecuteSecondOrder(tool, MinDeflection, o_GoTo, o_PtMeas, o_EnableUser, o_SetMovesBufferLocked, o_ScanOnCurve, ref finalPosition, ref dataQ, ref vecP2, ct);
                if (rc != RETURN_CODE.NO_ERROR)
                {
                    return rc;
                }

                res1.AddRange(vecP2);
                res2.AddRange(vecP2);
                rc = ExecuteThirdOrder(tool, MinDeflection, o_GoTo, o_PtMeas, o_EnableUser, o_SetMovesBufferLocked, o_ScanOnCurve, ref finalPosition, ref dataQ, ref vecP3, ct);
                if (rc != RETURN_CODE.NO_ERROR)
                {
                    return rc;
                }

                res2.AddRange(vecP3);
                // Returns to the calibre position between the two deflection passes so that the
                // max-deflection pass starts from the same place. A failed move ends the calibration.
                rc = MoveOnCalibrePosition(CalibrationData, -(CalibrationData.Tool.PrimaryDirection), finalPosition, o_GoTo, o_PtMeas, o_EnableUser, o_SetMovesBufferLocked, ref dataQ, ct);
                if (rc != RETURN_CODE.NO_ERROR)
                {
                    return rc;
                }
                o_Probe_SetDesiredDeflection(MaxDeflection);
                o_SetScanRetractDistance(ApproachDistance + MaxDeflection);

                // This call again gets the entry currentPosition, not finalPosition, as the tip's
                // starting direction.
                rc = ExecuteFirstOrder(tool, MaxDeflection, currentPosition, o_GoTo, o_PtMeas, o_EnableUser, o_SetMovesBufferLocked, o_ScanOnCurve, ref finalPosition, ref dataQ, ref vecP1, ct);
                if (rc != RETURN_CODE.NO_ERROR)
                {
                    return rc;
                }

                res.AddRange(vecP1);
                res1.AddRange(vecP1);
                res2.AddRange(vecP1);
                rc = ExecuteSecondOrder(tool, MaxDeflection, o_GoTo, o_PtMeas, o_EnableUser, o_SetMovesBufferLocked, o_ScanOnCurve, ref finalPosition, ref dataQ, ref vecP2, ct);
                if (rc != RETURN_CODE.NO_ERROR)
                {
                    return rc;
                }

                res1.AddRange(vecP2);
                res2.AddRange(vecP2);
                rc = ExecuteThirdOrder(tool, MaxDeflection, o_GoTo, o_PtMeas, o_EnableUser, o_SetMovesBufferLocked, o_ScanOnCurve, ref finalPosition, ref dataQ, ref vecP3, ct);
                if (rc != RETURN_CODE.NO_ERROR)
                {
                    return rc;
                }

                res2.AddRange(vecP3);
                // The return code of this last move is not checked; the fits below run either way.
                MoveOnCalibrePosition(CalibrationData, -(CalibrationData.Tool.PrimaryDirection), finalPosition, o_GoTo, o_PtMeas, o_EnableUser, o_SetMovesBufferLocked, ref dataQ, ct);
                
                result.Points = res2.ToArray();
                result.ScanningParameters.HomeDeflection = offset;
                TScanningTipCalibrationResult p1Res = new TScanningTipCalibrationResult();
                // Order-1 fit over res. Its coefficients, copied for rows 0 to 3 and then negated,
                // become the machine coefficients.
                result.ErrorCode = CalculateDeflection(1, offset, res, ref p1Res, o_Meltazo_Optimize);
                result.ScanningParameters.MachineCoefficients = Negate(ConvertPolynomialToCoefficients(p1Res.PolynomialCoefficients));
                TScanningTipCalibrationResult p3Res = new TScanningTipCalibrationResult();
                // ErrorCode is assigned again here, so only the order-3 fit's code reaches the
                // caller. QualifyComplete treats a non-zero value as too few scan points.
                result.ErrorCode = CalculateDeflection(3, offset, res2, ref p3Res, o_Meltazo_Optimize);
                // Polynomial coefficients and the fitted sphere both come from the order-3 fit
                // over every point.
                result.ScanningParameters.PolynomialCoefficients = p3Res.PolynomialCoefficients;
                result.Sphere = p3Res.Sphere;
                result.Points = res2.ToArray();
            }
            finally
            {
                // Runs on every exit, including early returns, so the probe gets its saved desired
                // deflection and matching retract distance back.
                res.Clear();
                res1.Clear();
                res2.Clear();

                o_Probe_SetDesiredDeflection(previousDeflection);
                o_SetScanRetractDistance(ApproachDistance + previousDeflection);
            }
            // NO_ERROR is returned whenever all moves succeeded, even if a fit failed; that
            // failure travels in result.ErrorCode.
            return RETURN_CODE.NO_ERROR;
        }

        /// <summary>
        /// Sets up a TMeltazoScanningTipCalibration with the home offset, the learned sphere as its
        /// starting sphere, the calibration tool, the order narrowed to a byte and a copy of the
        /// points, and returns the int code from Execute. The fitted output arrives through result.
        /// </summary>
        private int CalculateDeflection(int order, TOffset homeDeflection, TMeasuredPointList points, ref TScanningTipCalibrationResult result, d_Meltazo_Optimize o_Meltazo_Optimize)
        {
            TMeltazoScanningTipCalibration calibration = new TMeltazoScanningTipCalibration(o_Meltazo_Optimize);
            calibration.HomeDeflection = homeDeflection;
            calibration.Sphere = CalibrationData.LearnedSphere.Geometric.Sphere;
            calibration.Tool = CalibrationData.Tool;
            calibration.Order = (byte)order;
            calibration.Points = points.ToArray();
            return calibration.Execute(ref result);
        }

        /// <summary>
        /// Moves the tip over the sphere by shortest path, from the direction of currentPosition
        /// seen from the offset sphere center to direction, touching along the way. Touch results
        /// are dropped and only the return code comes back.
        /// </summary>
        protected RETURN_CODE MoveOnCalibrePosition(TCalibrationSphereData calibrationData, TDirection direction, TLocation currentPosition, 
                                                    d_GoTo o_GoTo, d_PtMeas o_PtMeas, d_EnableUser o_EnableUser, d_SetMovesBufferLocked o_SetMovesBufferLocked,
                                                    ref Queue<TactileData> dataQ, CancellationToken ct)
        {
            // Checks fewer delegates than the phases; a null o_SetMovesBufferLocked or
            // o_EnableUser goes straight to ExecuteTouchPath.
            if (o_GoTo == null || o_PtMeas == null || dataQ == null)
            {
                Calibration.trace(true, "TScanningCalibrationOnSphere.MoveOnCalibrePosition", "problem in event setup!");
                return RETURN_CODE.CMM_ERROR;
            }

            TGeometricSphere sphereT;
            TDirection tipDirection, nextDirT;
            TTheoreticalPointArray theoreticalPoints;
            TMeasuredPointList res = new TMeasuredPointList();

            sphereT = Calibre.Sphere;
            // Uses calibrationData.Tool's offset rather than a tool argument, so calibrationData
            // must describe the tool being calibrated.
            sphereT.Center = FCalibre.Sphere.Center - calibrationData.Tool.Offset;
            tipDirection = new TDirection(sphereT.Center, currentPosition);
            nextDirT = direction;
            theoreticalPoints = TSpherePointsFactory.GenerateShortestPath(sphereT, tipDirection, nextDirT, ShortestPath, calibrationData.Tool);
            RETURN_CODE rc = Executor.ExecuteTouchPath(theoreticalPoints, ApproachDistance, o_GoTo, o_PtMeas, o_EnableUser, o_SetMovesBufferLocked, ref dataQ, ref res, ct);
            return rc;
        }

        /// <summary>
        /// Returns the path followed by its reverse, so the result has twice the length and ends on
        /// path[0]. The middle point appears twice in a row: [A, B, C] becomes [A, B, C, C, B, A].
        /// An empty path gives an empty result.
        /// </summary>
        protected TTheoreticalPointArray AppendReversedPath(TTheoreticalPointArray path)
        {
            int i;
            TTheoreticalPointArray result = new TTheoreticalPointArray();
            for (i = 0; i < path.Count; i++)
            {
                result.Add(path[i]);
            }
            for (i = path.Count - 1; i >= 0; i--)
            {
                result.Add(path[i]);
            }
            return result;
        }

        /// <summary>
        /// Runs the inherited touch calibration with the probe prepared for it. It homes the probe,
        /// loads DefaultMatrix, enables zero-deflection probe points and forces CNC.Retract.Disable
        /// to "False". The finally block disables zero-deflection points and restores the saved
        /// property value, whatever the outcome.
        /// </summary>
        protected virtual CALIB_RETURN_CODE CalibrateComplete(ref CalibrationResult result, TCalibrationTool tool, tCmcPosition currentPosition, 
                                                              d_GetProp o_GetProp, d_SetProp o_SetProp, d_GoTo o_GoTo, d_PtMeas o_PtMeas,
                                                              d_SetMovesBufferLocked o_SetMovesBufferLocked, d_EnableUser o_EnableUser, 
                                                              d_Probe_GetDesiredDeflection o_Probe_GetDesiredDeflection, 
                                                              d_Probe_GetActualDeflection o_Probe_GetActualDeflection,
                                                              d_Probe_SetDesiredDeflection o_Probe_SetDesiredDeflection,
                                                              d_Probe_SetCalibrationMatrix o_Probe_SetCalibrationMatrix, 
                                                              d_Probe_SetZeroDeflectionProbePointsEnabled o_Probe_SetZeroDeflectionProbePointsEnabled, 
                                                              d_Probe_Home o_HomeProbe, ref Queue<TactileData> dataQ, CancellationToken ct)
        {
            if (o_Probe_GetActualDeflection == null || o_HomeProbe == null || o_Probe_SetZeroDeflectionProbePointsEnabled == null || o_Probe_SetCalibrationMatrix == null || 
                o_SetMovesBufferLocked == null || o_GetProp == null || o_SetProp == null)
            {
                Calibration.trace(true, "TScanningCalibrationOnSphere.CalibrateComplete", "problem in event setup!");
                return CALIB_RETURN_CODE.ERROR;
            }

            CALIB_RETURN_CODE result1 = CALIB_RETURN_CODE.NO_ERROR;
            CalibrationResult resultT = new CalibrationResult();
            tDeflection deflection = new tDeflection();
            // Holds "False" until the read below replaces it, and this is the value the finally
            // block writes back.
            string value = false.ToString();
            try
            {
                o_HomeProbe(ref deflection);
                o_Probe_SetCalibrationMatrix(ConvertToTMatrix(DefaultMatrix));
                o_Probe_SetZeroDeflectionProbePointsEnabled(true);
                o_GetProp("CNC.Retract.Disable", ref value);
                // After the write, the property is polled until it reads back as "False", so the
                // calibration starts only once the setting has taken effect.
                o_SetProp("CNC.Retract.Disable", false.ToString());
                string flagT = "";
                // flagT starts empty, so at least one read happens. The loop polls every 10 ms
                // with no time limit and does not check ct.
                while (flagT != false.ToString())
                {
                    Thread.Sleep(10);
                    o_GetProp("CNC.Retract.Disable", ref flagT);
                }
                // base.Calibrate fills resultT, and result takes it only after the call returns.
                result1 = base.Calibrate(ref resultT, tool, currentPosition, o_GoTo, o_PtMeas, o_SetMovesBufferLocked, o_EnableUser, ref dataQ, ct);
                o_Probe_SetZeroDeflectionProbePointsEnabled(false);
                result = resultT;
            }
            finally
            {
                // Runs on every exit, including exceptions, so zero-deflection points end up
                // switched off and the retract setting gets its saved value back.
                o_Probe_SetZeroDeflectionProbePointsEnabled(false);
                o_SetProp("CNC.Retract.Disable", value);
            }
            return result1;
        }

        /// <summary>
        /// Full scanning qualification. It prepares the probe and CalibrationData, runs
        /// CalibrateDeflection, and on success derives tip radius, offset and scanning parameters
        /// from the order-3 sphere fit. RETURN_CODE values are mapped to CALIB_RETURN_CODE values,
        /// and a non-zero fit code overrides success at the end.
        /// </summary>
        protected virtual CALIB_RETURN_CODE QualifyComplete(ref CalibrationResult result, TCalibrationTool tool, tCmcPosition currentPosition, 
                                                            d_GetProp o_GetProp, d_SetProp o_SetProp, d_GoTo o_GoTo, d_GoToOnCircle o_GoToOnCircle, d_PtMeas o_PtMeas, 
                                                            d_SetMovesBufferLocked o_SetMovesBufferLocked, d_ScanOnCurve o_ScanOnCurve, d_ScanOnPoint o_ScanOnPoint, 
                                                            d_EnableUser o_EnableUser, 
                                                            d_Probe_GetDesiredDeflection o_Probe_GetDesiredDeflection, d_Probe_GetActualDeflection o_Probe_GetActualDeflection, 
                                                            d_Probe_SetDesiredDeflection o_Probe_SetDesiredDeflection, d_Probe_SetMinimumDeflectionForMeas o_Probe_SetMinimumDeflectionForMeas, 
                                                            d_SetScanRetractDistance o_SetScanRetractDistance, d_Probe_SetCalibrationMatrix o_Probe_SetCalibrationMatrix, 
                                                            d_Probe_SetZeroDeflectionProbePointsEnabled o_Probe_SetZeroDeflectionProbePointsEnabled, 
                                                            d_Probe_Home o_HomeProbe, d_Q1_Init o_Q1_Init, d_Q1_CalculateMatrix o_Q1_CalculateMatrix, d_Q1_GetMatrix o_Q1_GetMatrix, d_Meltazo_Optimize o_Meltazo_Optimize, 
                                                            ref Queue<TactileData> dataQ, CancellationToken ct)
        {
            if (o_EnableUser == null || o_HomeProbe == null || o_Probe_SetZeroDeflectionProbePointsEnabled == null || o_Probe_SetCalibrationMatrix == null)
            {
                Calibration.trace(true, "TScanningCalibrationOnSphere.QualifyComplete", "problem in event setup!");
                return CALIB_RETURN_CODE.ERROR;
            }

            CalibrationResult resultT = new CalibrationResult();
            tDeflection deflection = new tDeflection();
            TCalibrationOnSphereDeflectionResult deflectionResultT = new TCalibrationOnSphereDeflectionResult();

            try
            {
                // o_EnableUser is called with (false, true) before the probe is homed.
                o_EnableUser(false, true);
                o_HomeProbe(ref deflection);
                o_Probe_SetCalibrationMatrix(ConvertToTMatrix(DefaultMatrix));
                // CalibrationData is replaced with fresh data for this tool and calibre. The
                // phases read its alignment, limits, states and learned sphere, so this must
                // happen before CalibrateDeflection.
                CalibrationData = new TCalibrationSphereData(tool, Calibre);
                resultT.Calibre.Position = FCalibre.Sphere.Center;
                resultT.Calibre.Dimension = FCalibre.Sphere.Diameter;
                resultT.Calibre.SigmaValue = 0.0;
                resultT.Calibre.FormError = 0.0;
                resultT.Tool = tool;
                // The learned sphere starts as the nominal calibre, touched from outside. The
                // phases take their touch side from it, and CalculateDeflection passes it as the
                // fit's starting sphere.
                CalibrationData.LearnedSphere.Geometric.Sphere.Center = FCalibre.Sphere.Center;
                CalibrationData.LearnedSphere.Geometric.Sphere.Diameter = FCalibre.Sphere.Diameter;
                CalibrationData.LearnedSphere.Geometric.Side = TTouchSide.tsOutside;
                CalibrationData.Tool = resultT.Tool;
                RETURN_CODE rc = CalibrateDeflection(resultT.Tool, currentPosition, o_GoTo, o_GoToOnCircle, o_PtMeas, o_EnableUser, o_SetMovesBufferLocked, o_ScanOnCurve,
                    o_Probe_GetDesiredDeflection, o_Probe_GetActualDeflection, o_Probe_SetDesiredDeflection, o_SetScanRetractDistance, o_Meltazo_Optimize, ref dataQ, ref deflectionResultT, ct);
                switch (rc)
                {
                    // Only this branch assigns result. Every other code returns early and leaves
                    // the caller's result unchanged.
                    case RETURN_CODE.NO_ERROR:
                        result = resultT;
                        // The learned sphere is replaced by the order-3 fit, and its sigma and
                        // form error go into the reported calibre.
                        CalibrationData.LearnedSphere.Geometric.Sphere = deflectionResultT.Sphere.GeometricResult;
                        CalibrationData.LearnedSphere.SigmaValue = deflectionResultT.Sphere.SigmaValue;
                        CalibrationData.LearnedSphere.FormError = deflectionResultT.Sphere.FormError;
                        result.Calibre.Position = FCalibre.Sphere.Center;
                        result.Calibre.Dimension = FCalibre.Sphere.Diameter;
                        result.Calibre.SigmaValue = CalibrationData.LearnedSphere.SigmaValue;
                        result.Calibre.FormError = CalibrationData.LearnedSphere.FormError;
                        // Tip radius is the fitted radius minus the calibre radius: a fit of 12.5
                        // on a calibre of 10 gives 2.5. Offset is the fitted center minus the
                        // calibre center.
                        result.Tool.TipRadius = CalibrationData.LearnedSphere.Geometric.Sphere.Radius - FCalibre.Sphere.Radius;
                        result.Tool.Offset = CalibrationData.LearnedSphere.Geometric.Sphere.Center - FCalibre.Sphere.Center;
                        result.Tool.Scanning = deflectionResultT.ScanningParameters;
                        break;
                    case RETURN_CODE.CMM_ERROR:
                        return CALIB_RETURN_CODE.ERROR;
                    // A TACTILE_MACHINE_COEFFICIENTS code becomes SCANNING_OPTIMIZE_COEFFICIENTS.
                    // Any code not listed becomes CMM_ERROR, while CMM_ERROR itself becomes ERROR.
                    case RETURN_CODE.TACTILE_MACHINE_COEFFICIENTS:
                        return CALIB_RETURN_CODE.SCANNING_OPTIMIZE_COEFFICIENTS;
                    default:
                        return CALIB_RETURN_CODE.CMM_ERROR;
                }
            }
            finally
            {
                o_Probe_SetZeroDeflectionProbePointsEnabled(false);
            }
            // Checked after result is filled: a non-zero order-3 fit code still turns the return
            // into MIN_POINTS_SCAN_CALIBRATION_ERROR, although result keeps the fitted values.
            if (deflectionResultT.ErrorCode != 0)
            {
                return CALIB_RETURN_CODE.MIN_POINTS_SCAN_CALIBRATION_ERROR;
            }
            return CALIB_RETURN_CODE.NO_ERROR;
        }

        public virtual CALIB_RETURN_CODE CalibrateScanProbe(ref CalibrationResult result, TCalibrationTool tool, tCmcPosition currpos, d_GetProp o_GetProp, d_SetProp o_SetProp,
                                                            d_GoTo o_GoTo, d_PtMeas o_PtMeas, d_SetMovesBufferLocked o_SetMovesBufferLocked, d_EnableUser o_EnableUser, 
                                                            d_Probe_GetDesiredDeflection o_Probe_GetDesiredDeflection, d_Probe_GetActualDeflection o_Probe_GetActualDeflection, 
                                                            d_Probe_SetDesiredDeflection o_Probe_SetDesiredDeflection, d_Probe_SetMinimumDeflectionForMeas o_Probe_SetMinimumDeflectionForMeas, 
                                                            d_Probe_SetCalibrationMatrix o_Probe_SetCalibrationMatrix, d_Probe_SetZeroDeflectionProbePointsEnabled o_Probe_SetZeroDeflectionProbePointsEnabled, 
                                                            d_Probe_Home o_HomeProbe, ref Queue<TactileData> dataQ, CancellationToken ct, bool useBaseMethod = false)
        {
            // With useBaseMethod, base.Qualify runs directly and none of CalibrateComplete's probe
            // and retract setup happens.
            if (useBaseMethod)
            {
                return base.Qualify(ref result, tool, currpos, o_GoTo, o_PtMeas, o_SetMovesBufferLocked, o_EnableUser, ref dataQ, ct);
            }
            return CalibrateComplete(ref result, tool, currpos, o_GetProp, o_SetProp, o_GoTo, o_PtMeas, o_SetMovesBufferLocked, o_EnableUser, o_Probe_GetDesiredDeflection, 
                o_Probe_GetActualDeflection, o_Probe_SetDesiredDeflection, o_Probe_SetCalibrationMatrix, o_Probe_SetZeroDeflectionProbePointsEnabled, o_HomeProbe, ref dataQ, ct);
        }

        /// <summary>
        /// useBaseMethod is accepted but not read; this always runs QualifyComplete.
        /// </summary>
        public virtual CALIB_RETURN_CODE QualifyScanProbe(ref CalibrationResult result, TCalibrationTool tool, tCmcPosition currpos, d_GetProp o_GetProp, d_SetProp o_SetProp, 
                                                          d_GoTo o_GoTo, d_GoToOnCircle o_GoToOnCircle, d_PtMeas o_PtMeas, d_SetMovesBufferLocked o_SetMovesBufferLocked, d_ScanOnCurve o_ScanOnCurve, 
                                                          d_ScanOnPoint o_ScanOnPoint, d_EnableUser o_EnableUser, d_Probe_GetDesiredDeflection o_Probe_GetDesiredDeflection, 
                                                          d_Probe_GetActualDeflection o_Probe_GetActualDeflection, d_Probe_SetDesiredDeflection o_Probe_SetDesiredDeflection, 
                                                          d_Probe_SetMinimumDeflectionForMeas o_Probe_SetMinimumDeflectionForMeas, d_SetScanRetractDistance o_SetScanRetractDistance, 
                                                          d_Probe_SetCalibrationMatrix o_Probe_SetCalibrationMatrix, d_Probe_SetZeroDeflectionProbePointsEnabled o_Probe_SetZeroDeflectionProbePointsEnabled, 
                                                          d_Probe_Home o_HomeProbe, d_Q1_Init o_Q1_Init, d_Q1_CalculateMatrix o_Q1_CalculateMatrix, d_Q1_GetMatrix o_Q1_GetMatrix, d_Meltazo_Optimize o_Meltazo_Optimize, 
                                                          ref Queue<TactileData> dataQ, CancellationToken ct, bool useBaseMethod = false)
        {
            return QualifyComplete(ref result, tool, currpos, o_GetProp, o_SetProp, o_GoTo, o_GoToOnCircle, o_PtMeas, o_SetMovesBufferLocked, o_ScanOnCurve, o_ScanOnPoint, 
                o_EnableUser, o_Probe_GetDesiredDeflection, o_Probe_GetActualDeflection, o_Probe_SetDesiredDeflection, o_Probe_SetMinimumDeflectionForMeas, o_SetScanRetractDistance, 
                o_Probe_SetCalibrationMatrix, o_Probe_SetZeroDeflectionProbePointsEnabled, o_HomeProbe, o_Q1_Init, o_Q1_CalculateMatrix, o_Q1_GetMatrix, o_Meltazo_Optimize, ref dataQ, ct);
        }

        /// <summary>
        /// Copies location, direction and timestamp from each picked point, and stamps every point
        /// with the same pointID, 0 by default. tipRadius is not read, so no tip compensation
        /// happens here.
        /// </summary>
        public static TMeasuredPointArray ConvertPickedPointsToMeasuredPoints(TPickedPointArray source, double tipRadius, int pointID = 0)
        {
            TMeasuredPointArray tArray = new TMeasuredPointArray();
            // Capacity is copied from the source's capacity, not its count.
            tArray.Capacity = source.Capacity;
            foreach (var item in source)
            {
                TMeasuredPoint point = new TMeasuredPoint();

                point.Location = item.Location;
                point.Direction = item.Direction;
                point.PointID = pointID;
                point.TimeStamp = item.TimeStamp;
                tArray.Add(point);
            }
            return tArray;
        }

        /// <summary>
        /// Takes rows 1 to 3 and columns 0 to 2: row n fills Xn, Yn and Zn from columns 0, 1 and 2.
        /// Row 0 of the table is not used.
        /// </summary>
        public static tMatrix ConvertToTMatrix(tPolynomialCoefficients source)
        {
            tMatrix result;
            result.X1 = source[1, 0];
            result.Y1 = source[1, 1]; 
            result.Z1 = source[1, 2];
            result.X2 = source[2, 0];
            result.Y2 = source[2, 1];
            result.Z2 = source[2, 2]; 
            result.X3 = source[3, 0]; 
            result.Y3 = source[3, 1]; 
            result.Z3 = source[3, 2];
            return result;
        }

        /// <summary>
        /// Copies rows 0 to 3, columns 0 to 2, into a table from tPolynomialCoefficients.Empty().
        /// Entries outside that range keep whatever Empty gives them.
        /// </summary>
        public static tPolynomialCoefficients ConvertPolynomialToCoefficients(tPolynomialCoefficients polynomial)
        {
            int i, j;
            tPolynomialCoefficients tPc = tPolynomialCoefficients.Empty();
            for (i = 0; i <= 3; i++)
            {
                for (j = 0; j <= 2; j++)
                {
                    tPc[i, j] = polynomial[i, j];
                }
            }
            return tPc;
        }

        /// <summary>
        /// Same copy as ConvertPolynomialToCoefficients with every entry's sign flipped.
        /// CalibrateDeflection applies it to the order-1 coefficients to get MachineCoefficients.
        /// </summary>
        public static tPolynomialCoefficients Negate(tPolynomialCoefficients polynomial)
        {
            int i, j;
            tPolynomialCoefficients tPc = tPolynomialCoefficients.Empty();
            for (i = 0; i <= 3; i++)
            {
                for (j = 0; j <= 2; j++)
                {
                    tPc[i, j] = -polynomial[i, j];
                }
            }
            return tPc;
        }
    }
}
