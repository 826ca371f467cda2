/*
 * Runs a validation on a reference sphere. Execute checks the scan compensator, then dispatches on
 * the validation type to one of two routines. Each routine walks the pose list from
 * SphericalCoordinatePointFactory around the sphere, skipping poses near the stem direction. It
 * moves to each pose through Executor and the caller's motion callbacks, probes once by touch or
 * by scan, and collects measured points. Execute then passes every point through IScanCompensator
 * and fits a sphere into calculatedSphere. Both routines finish by swinging the tool back to the
 * pose at theta 0 and phi 0. The caller's dataQ queue is shared through every probing call.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using Vallerix.Cmm.Server;
using Vallerix.Cmm.Server.Devices.Interface;
using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Math.Geometry;
using COSCANNING_PROBE_CALIBRATIONLib;
using Vallerix.Collections;
using PathPlanning = Vallerix.Math.Geometry.PathPlanning;

namespace Vallerix.Cmm.Server.Calibration
{
    /// <summary>
    /// contexte de classe pour les calibrations sur outil de reference
    /// </summary>        
    public class Validator : TCustomCalibrationOnSphere        
    {

        /// <summary>
        /// Returns CALIB_OK only after the points are acquired, each one is compensated, and a
        /// sphere is fitted. Any earlier non-OK code is returned unchanged, and calculatedSphere is
        /// then left as the caller passed it. The o_ callbacks are handed through to Executor, and
        /// only the one matching the chosen mode is used for probing. Exceptions thrown inside the
        /// scan routine, and the one from the SPHERE type, are not caught here.
        /// </summary>
        public CALIB_RETURN_CODE Execute(CMM_VALIDATION_TYPE type, TCalibrationTool tool, TCalibreSphere calibre,
            tCmcPosition currentPosition,            
            double approachDistance, 
            Func<int, tCmcPosition, RETURN_CODE> o_GoTo,
            Func<int, tCmcPosition, tCmcPosition, tCmcPosition, RETURN_CODE> o_GoToOnCircle,
            Func<int, tCmcPosition, RETURN_CODE> o_PtMeas, 
            Func<int, tCmcPosition, RETURN_CODE> o_ScanOnPoint,
            Func<bool, bool, RETURN_CODE> o_EnableUser,
            ref Queue<TactileData> dataQ,
            ref IScanCompensator compensator,
            ref TGeometricSphereResult calculatedSphere,
            System.Threading.CancellationToken ct)
        {
            // Both checks run before any motion, so the machine does not move unless a usable
            // compensator is present.
            if (compensator == null)
            {
                return CALIB_RETURN_CODE.CALIB_UNEXPECTED_ERROR;
            }
            if (!compensator.IsAvailable())
            {
                return CALIB_RETURN_CODE.CALIB_UNEXPECTED_ERROR;
            }
            CALIB_RETURN_CODE ret;
            switch (type)
            {
                // Both modes share the compensation and fit steps below; only the way points are
                // acquired differs.
                case CMM_VALIDATION_TYPE.CMM_VALIDATION_LSP:
                case CMM_VALIDATION_TYPE.CMM_VALIDATION_SCANNING:
                    {
                        Vallerix.Collections.TMeasuredPointList spherePoints =
                            new Vallerix.Collections.TMeasuredPointList();
                        if (type == CMM_VALIDATION_TYPE.CMM_VALIDATION_LSP)
                        {
                            // Touch mode: one discrete point per pose, probed through o_PtMeas.
                            ret = Sphere25_LSPType(tool, calibre, currentPosition, approachDistance, o_GoTo, o_GoToOnCircle, o_PtMeas, o_EnableUser, ref dataQ, ct, ref spherePoints);
                        }
                        else
                        {
                            // Scan mode: probes through o_ScanOnPoint and already reduces each
                            // pose's scan to one averaged point before returning.
                            ret = Sphere25_LSPTypeScan(tool, calibre, currentPosition, approachDistance, o_GoTo, o_GoToOnCircle, o_ScanOnPoint, o_EnableUser, ref compensator, ref dataQ, ct, ref spherePoints);
                        }
                        // if anything went wrong in throwing the probe
                        if (ret != CALIB_RETURN_CODE.CALIB_OK)
                        {
                            return ret;                        
                        }

                        // compensate the whole list of measured points
                        for (int pi = 0; pi < spherePoints.Count; pi++)
                        {
                            // reformat
                            tProbePoint pointData = new tProbePoint()
                            {
                                X = spherePoints[pi].Location.x,
                                Y = spherePoints[pi].Location.y,
                                Z = spherePoints[pi].Location.z,
                                I = spherePoints[pi].Direction.i,
                                J = spherePoints[pi].Direction.j,
                                K = spherePoints[pi].Direction.k
                            };
                            // The point is reformatted into tProbePoint for the compensator. The
                            // corrected values are copied field by field back into the list
                            // element at the same index.
                            tProbePoint dataCorrectResult = compensator.CompensatePoint(ref pointData);
                            TMeasuredPoint rotatePoint = spherePoints[pi];
                            rotatePoint.Location.x = dataCorrectResult.X;
                            rotatePoint.Location.y = dataCorrectResult.Y;
                            rotatePoint.Location.z = dataCorrectResult.Z;
                            rotatePoint.Direction.i = dataCorrectResult.I;
                            rotatePoint.Direction.j = dataCorrectResult.J;
                            rotatePoint.Direction.k = dataCorrectResult.K;
                            spherePoints[pi] = rotatePoint;
                        }

                        
                        // calculate sphere
                        if (spherePoints.Count < 4)
                        {
                            // A sphere has four unknowns (centre x, y, z and radius), so a fit
                            // needs at least four points.
                            Calibration.trace(true, "Validator.Execute", "not enough points to calculate sphere!");
                            return CALIB_RETURN_CODE.CALIB_LACK_ORDER_WITH_SPHERE;
                        }
                        try
                        {
                            // Only the fit is wrapped. Any exception it throws becomes
                            // CALIB_UNEXPECTED_ERROR, and calculatedSphere is not assigned.
                            calculatedSphere = Geometrics.CalculateSphere(spherePoints.ToArray());
                        }
                        catch (Exception ex)
                        {
                            return CALIB_RETURN_CODE.CALIB_UNEXPECTED_ERROR;
                        }
                        ret = CALIB_RETURN_CODE.CALIB_OK;
                        break;
                    }
                case CMM_VALIDATION_TYPE.CMM_VALIDATION_SPHERE:
                    // Unlike the other failure paths, this type throws instead of returning a
                    // code.
                    throw new NotSupportedException();
                default:
                    return CALIB_RETURN_CODE.CALIB_UNEXPECTED_ERROR;
            }
            return ret;
        }       

        /// <summary>
        /// Touch-probing routine. It visits every generated pose whose direction lies outside
        /// calibre.AvoidanceZone around calibre.SteamDirection. At each pose it positions the
        /// probe, measures one point toward the sphere, adds it to spherePoints and retracts to the
        /// pose. Every motion or measurement failure returns CALIB_GOTO_CIRCLE_FAILED straight
        /// away, leaving the machine where that step stopped. Points already added stay in
        /// spherePoints.
        /// </summary>
        CALIB_RETURN_CODE Sphere25_LSPType(TCalibrationTool tool, TCalibreSphere calibre,
            tCmcPosition currentPosition, double approachDistance,
            Func<int, tCmcPosition, RETURN_CODE> o_GoTo,
            Func<int, tCmcPosition, tCmcPosition, tCmcPosition, RETURN_CODE> o_GoToOnCircle,
            Func<int, tCmcPosition, RETURN_CODE> o_PtMeas,
            Func<bool, bool, RETURN_CODE> o_EnableUser,
            ref Queue<TactileData> dataQ,
            CancellationToken ct,
            ref Vallerix.Collections.TMeasuredPointList spherePoints)
        {
            RETURN_CODE tRet;
            TDirection tcDir;
            TLocation pos = TLocation.Empty();

            
            if (tool.SecondaryDirection.IsEmpty())
            {
                // An empty secondary direction is replaced by (0, -1, 0) and written onto tool
                // itself, so axeExt below always has two directions to combine.
                tool.SecondaryDirection = new TDirection() { i = 0.0, j = -1.0, k = 0.0 };
            }

            // vecteur d'axe de routation du plan d'anti-zone
            TDirection axeExt = TDirection.External(tool.PrimaryDirection, tool.SecondaryDirection);
            /////// composants du vecteur d'axe de rotation horizontale
            TDirection axeTool = tool.PrimaryDirection;
            // position de la pointe
            TLocation tipLoc = new TLocation
            {
                x = calibre.Sphere.Center.x - tool.Offset.x,
                y = calibre.Sphere.Center.y - tool.Offset.y,
                z = calibre.Sphere.Center.z - tool.Offset.z
            };
            // position courante de la MMT
            TLocation tipCurrentLoc = new TLocation
            {
                x = currentPosition.X,
                y = currentPosition.Y,
                z = currentPosition.Z
            };

            TLocation locOut = TLocation.Empty();
            TDirection dirOut = TDirection.Empty();

            // spherical coordinate system
            const double RotationAngleStep = 0.1;
            // Stand-off radius for the poses: the probe tip ends approachDistance clear of the
            // sphere surface. For example, sphere radius 12.5, tip radius 1 and approach distance
            // 2 give poses 15.5 from the centre.
            double radius = calibre.Sphere.Radius + tool.TipRadius + approachDistance;
            // The loop visits the poses in the order this factory returns them.
            var sphericalCoordinateSystem = PathPlanning.SphericalCoordinatePointFactory.GenerateSpherePoints(PathPlanning.SphericalCoordinatePointGenerationMode.Default);
            double lumpSumRotThetaRad = sphericalCoordinateSystem[0].theta;

            foreach (var sPt in sphericalCoordinateSystem)
            {
                // RotatePoint writes the pose position into pos and returns the probing direction
                // at that pose.
                tcDir = PathPlanning.SphericalCoordinatePointFactory.RotatePoint(ref pos, calibre.Sphere.Center, tool, sPt.theta, sPt.phi, axeExt, axeTool, radius);
                // STEAM avoidance
                if (SpaceUtils.ExtractAngle(calibre.SteamDirection, tcDir) <= calibre.AvoidanceZone)
                {
                    // A skipped pose leaves tipCurrentLoc unchanged, so the next arc starts from
                    // the last pose actually visited.
                    continue;
                }
                // Poses with theta above 0.1 rad (about 5.7 degrees) are reached by an arc around
                // tipLoc. Poses at or below it are reached by a straight move.
                if (sPt.theta > RotationAngleStep)
                {
                    // rotation calculations
                    TDirection tmpVect0 = new TDirection(tipLoc, tipCurrentLoc);
                    // The arc's third argument is built from TDirection.External of two vectors
                    // from tipLoc: one toward where the probe is now and one toward the target
                    // pose.
                    TDirection tmpVect1 = new TDirection(tipLoc, pos);
                    TDirection tmpVect2 = TDirection.External(tmpVect0, tmpVect1);
                    TLocation circRotCenter = new TLocation(tmpVect2.i, tmpVect2.j, tmpVect2.k);
                    tRet = Vallerix.Cmm.Server.Process.Executor.MoveOnCircle(pos, tipLoc, circRotCenter, o_GoToOnCircle);
                    if (tRet != RETURN_CODE.RC_OK)
                    {
                        return CALIB_RETURN_CODE.CALIB_GOTO_CIRCLE_FAILED;
                    }
                }
                else
                {
                    // move to the calculated point, stop after it so that it is possible to make another rotation
                    tRet = Vallerix.Cmm.Server.Process.Executor.Move(pos, o_GoTo);
                    // The straight move ends at the pose, so the next pose can start a fresh arc
                    // from there.
                    if (tRet != RETURN_CODE.RC_OK)
                    {
                        return CALIB_RETURN_CODE.CALIB_GOTO_CIRCLE_FAILED;
                    }
                }

                // move forward in the mm direction until the probe responds
                TLocation locTouche = pos.Move(tcDir, 1.5 * approachDistance);
                // throw the probe until (and including) the contact is made
                tRet = Vallerix.Cmm.Server.Process.Executor.MeasurePoint(locTouche, ref locOut, ref dirOut, o_PtMeas, ref dataQ, ct);
                // if anything went wrong in throwing the probe
                if (tRet != RETURN_CODE.RC_OK)
                {
                    // A failed touch is reported with the same code as a failed move.
                    return CALIB_RETURN_CODE.CALIB_GOTO_CIRCLE_FAILED;
                }
                // Stores the contact location and direction returned by MeasurePoint, with 0.0 as
                // the third value.
                spherePoints.Add(locOut, dirOut, 0.0);

                // Retracts to the stand-off pose before the next pose, so the next move starts
                // clear of the sphere.
                tRet = Vallerix.Cmm.Server.Process.Executor.Move(pos, o_GoTo);
                if (tRet != RETURN_CODE.RC_OK)
                {
                    return CALIB_RETURN_CODE.CALIB_GOTO_CIRCLE_FAILED;
                }
                // Becomes the start point for the next arc's rotation vector.
                tipCurrentLoc = pos;
            }

            // This is the last visited pose, or the caller's starting position if every pose was
            // skipped.
            TLocation KPos = tipCurrentLoc;

            /////// rotation de l'outil sur lui meme
            tcDir = PathPlanning.SphericalCoordinatePointFactory.RotatePoint(ref pos, calibre.Sphere.Center, tool, 0, 0, axeExt, axeTool, radius);
            // Final move: an arc about tipLoc from KPos to the pose at theta 0 and phi 0, built
            // the same way as the arcs in the loop.
            TDirection tmpVect3 = new TDirection(tipLoc, KPos);
            TDirection tmpVect4 = new TDirection(tipLoc, pos);
            TDirection tmpVect5 = TDirection.External(tmpVect3, tmpVect4);
            TLocation circRotCenter1 = new TLocation(tmpVect5.i, tmpVect5.j, tmpVect5.k);
            tRet = Vallerix.Cmm.Server.Process.Executor.MoveOnCircle(pos, tipLoc, circRotCenter1, o_GoToOnCircle);
            if (tRet != RETURN_CODE.RC_OK)
            {
                return CALIB_RETURN_CODE.CALIB_GOTO_CIRCLE_FAILED;
            }
            // The measured points are returned through spherePoints and are not compensated here;
            // Execute does that.
            return CALIB_RETURN_CODE.CALIB_OK;
        }

        /// <summary>
        /// Scanning variant of the touch routine. At each pose it scans instead of touching,
        /// converts the scan to measured points tagged with the pose's index, and corrects them for
        /// home deflection. It keeps only the deflection range that ExtractDeflectionRange selects.
        /// After the closing arc, it replaces the collected points with one mean point per pose
        /// index. A scan failure returns CALIB_GOTO_SINGLE_TOUCH_FAILED, while offset or range
        /// failures throw InvalidOperationException.
        /// </summary>
        CALIB_RETURN_CODE Sphere25_LSPTypeScan(TCalibrationTool tool, TCalibreSphere calibre,
            tCmcPosition currentPosition, double approachDistance,
            Func<int, tCmcPosition, RETURN_CODE> o_GoTo,
            Func<int, tCmcPosition, tCmcPosition, tCmcPosition, RETURN_CODE> o_GoToOnCircle,
            Func<int, tCmcPosition, RETURN_CODE> o_ScanOnPoint,
            Func<bool, bool, RETURN_CODE> o_EnableUser,
            ref IScanCompensator compensator,
            ref Queue<TactileData> dataQ,
            CancellationToken ct,
            ref Vallerix.Collections.TMeasuredPointList spherePoints)
        {
            RETURN_CODE tRet;
            TDirection tcDir;
            TLocation pos = TLocation.Empty();

            // Created once and passed by reference to every ScanOnPoint call in the loop.
            TPickedPointArray calibrePoints = new TPickedPointArray();
            if (tool.SecondaryDirection.IsEmpty())
            {
                tool.SecondaryDirection = new TDirection() { i = 0.0, j = -1.0, k = 0.0 };
            }

            // vecteur d'axe de routation du plan d'anti-zone
            TDirection axeExt = TDirection.External(tool.PrimaryDirection, tool.SecondaryDirection);
            /////// composants du vecteur d'axe de rotation horizontale
            TDirection axeTool = tool.PrimaryDirection;            
            // position de la pointe
            TLocation tipLoc = new TLocation
            {
                x = calibre.Sphere.Center.x - tool.Offset.x,
                y = calibre.Sphere.Center.y - tool.Offset.y,
                z = calibre.Sphere.Center.z - tool.Offset.z
            };
            // position courante de la MMT
            TLocation tipCurrentLoc = new TLocation
            {
                x = currentPosition.X,
                y = currentPosition.Y,
                z = currentPosition.Z
            };

            // spherical coordinate system
            double rotationAngleStepRad = 0.1;
            double radius = calibre.Sphere.Radius + tool.TipRadius + approachDistance;
            var sphericalCoordinateSystem = PathPlanning.SphericalCoordinatePointFactory.GenerateSpherePoints(PathPlanning.SphericalCoordinatePointGenerationMode.Default);
            double lumpSumRotThetaRad = sphericalCoordinateSystem[0].theta;
            // Counts only the poses actually visited. It becomes the PointID of every point from
            // that pose's scan, which the averaging at the end groups by.
            int pointIndex = 0;

            foreach (var sPt in sphericalCoordinateSystem)
            {
                tcDir = PathPlanning.SphericalCoordinatePointFactory.RotatePoint(ref pos, calibre.Sphere.Center, tool, sPt.theta, sPt.phi, axeExt, axeTool, radius);
                // STEAM avoidance
                if (SpaceUtils.ExtractAngle(calibre.SteamDirection, tcDir) <= calibre.AvoidanceZone)
                {
                    // Skipped poses do not advance pointIndex, so IDs stay consecutive over the
                    // poses actually scanned.
                    continue;
                }
                if (sPt.theta > rotationAngleStepRad)
                {
                    // rotation calculations
                    TDirection tmpVect0 = new TDirection(tipLoc, tipCurrentLoc);
                    TDirection tmpVect1 = new TDirection(tipLoc, pos);
                    TDirection tmpVect2 = TDirection.External(tmpVect0, tmpVect1);
                    TLocation circRotCenter = new TLocation(tmpVect2.i, tmpVect2.j, tmpVect2.k);
                    tRet = Vallerix.Cmm.Server.Process.Executor.MoveOnCircle(pos, tipLoc, circRotCenter, o_GoToOnCircle);
                    if (tRet != RETURN_CODE.RC_OK)
                    {
                        return CALIB_RETURN_CODE.CALIB_GOTO_CIRCLE_FAILED;
                    }
                }
                else
                {
                    // move to the calculated point, stop after it so that it is possible to make another rotation
                    tRet = Vallerix.Cmm.Server.Process.Executor.Move(pos, o_GoTo);
                    if (tRet != RETURN_CODE.RC_OK)
                    {
                        return CALIB_RETURN_CODE.CALIB_GOTO_CIRCLE_FAILED;
                    }
                }

                // move forward in the mm direction until the probe responds
                TLocation locTouche = pos.Move(tcDir, 1.5 * approachDistance);
                // Appends one tab-separated line per pose to validatemeaspoints.txt in the
                // process's working directory: the touch target, then the target minus tipLoc. The
                // file is opened and closed for each pose.
                using (var sw = new System.IO.StreamWriter("validatemeaspoints.txt", true))
                {
                    sw.WriteLine(locTouche.x + "\t" + locTouche.y + "\t" + locTouche.z + "\t" +
                        (locTouche.x - tipLoc.x) + "\t" + (locTouche.y - tipLoc.y) + "\t" + (locTouche.z - tipLoc.z));
                }
                // throw the probe until (and including) the contact is made
                tRet = Vallerix.Cmm.Server.Process.Executor.ScanOnPoint(tipLoc, o_ScanOnPoint,
                    ref dataQ, ref calibrePoints);
                // if anything went wrong in throwing the probe
                if (tRet != RETURN_CODE.RC_OK)
                {
                    // Unlike the touch routine, a probing failure here has its own return code.
                    return CALIB_RETURN_CODE.CALIB_GOTO_SINGLE_TOUCH_FAILED;
                }                 
                // calculate point locations and directions for each scanned point (electric offset-corrected points are not applicable)
                // without trend removal scanning curve
                TMeasuredPointArray tmpArrProbePoints = TScanningCalibrationOnSphere.ConvertPickedPointsToMeasuredPoints(calibrePoints, tool.TipRadius, pointIndex);                
                // Receives the points kept by ExtractDeflectionRange below.
                TMeasuredPointArray tmpCorrProbePoints = new TMeasuredPointArray();                
                //Ajustement à 0
                if (!ScanProbeResponseAnalyzer.AdjustOffsets(ref tmpArrProbePoints,
                    new tDeflection()
                    {
                        P = (int)tool.Scanning.HomeDeflection.x,
                        Q = (int)tool.Scanning.HomeDeflection.y,
                        R = (int)tool.Scanning.HomeDeflection.z
                    }, tipLoc))
                {
                    // This exception, and the one below, is not caught in this class, so it leaves
                    // Execute with the machine still at the scan pose.
                    throw new InvalidOperationException();                    
                }
                //extraction du centre du point
                if (!ScanProbeResponseAnalyzer.ExtractDeflectionRange(tmpArrProbePoints, tool.Scanning.MachineCoefficients, 0.25, 0.3, true, ref tmpCorrProbePoints))
                {
                    throw new InvalidOperationException();                    
                }
                // Every kept point of this pose is added, each carrying the same PointID, so
                // spherePoints holds many points per pose until the averaging below.
                spherePoints.Add(tmpCorrProbePoints.ToArray());
                //retour a la position intiale
                tRet = Vallerix.Cmm.Server.Process.Executor.Move(pos, o_GoTo);
                if (tRet != RETURN_CODE.RC_OK)
                {
                    return CALIB_RETURN_CODE.CALIB_GOTO_CIRCLE_FAILED;
                }
                tipCurrentLoc = pos;
                // Advanced only after a pose's points are stored and the probe has retracted.
                pointIndex++;
            }

            // Last scanned pose, or the caller's start position if all poses were skipped.
            TLocation KPos = tipCurrentLoc;

            /////// rotation de l'outil sur lui meme
            tcDir = PathPlanning.SphericalCoordinatePointFactory.RotatePoint(ref pos, calibre.Sphere.Center, tool, 0, 0, axeExt, axeTool, radius);
            TDirection tmpVect3 = new TDirection(tipLoc, KPos);
            TDirection tmpVect4 = new TDirection(tipLoc, pos);
            TDirection tmpVect5 = TDirection.External(tmpVect3, tmpVect4);
            TLocation circRotCenter1 = new TLocation(tmpVect5.i, tmpVect5.j, tmpVect5.k);
            // Same closing arc to the theta 0, phi 0 pose as in the touch routine.
            tRet = Vallerix.Cmm.Server.Process.Executor.MoveOnCircle(pos, tipLoc, circRotCenter1, o_GoToOnCircle);
            if (tRet != RETURN_CODE.RC_OK)
            {
                return CALIB_RETURN_CODE.CALIB_GOTO_CIRCLE_FAILED;
            }
            //compensation des points audités
            foreach (var item in Enumerable.Reverse<TMeasuredPoint>(spherePoints))
            {
                TMeasuredPoint tItem = item;
                // reformat
                tProbePoint tPItem = new tProbePoint()
                {
                    X = tItem.Location.x,
                    Y = tItem.Location.y,
                    Z = tItem.Location.z,
                    I = tItem.Direction.i,
                    J = tItem.Direction.j,
                    K = tItem.Direction.k
                };
                compensator.CompensatePoint(ref tPItem);
            }
            //ré-moyenne des point bruts avec les mm PointID
            TMeasuredPointArray tmpCorrProbePoints2 = new TMeasuredPointArray();
            // Running sums for the current run of equal PointIDs. Runs are found only between
            // consecutive entries, so each pose's points must be contiguous. For example, IDs 0,
            // 0, 1 give two means: the first from two points, the second from one.
            TMeasuredPoint tmpMeanPoint = new TMeasuredPoint();
            int pointId = 0;
            int cnt = 0;
            for (int i = 0; i < spherePoints.Count; i++)
            {
                // A change of ID closes the current run: the sums are divided by the count, the
                // mean is stored, and the sums are reset. Directions are averaged component by
                // component and are not rescaled.
                if (spherePoints[i].PointID != pointId)
                {
                    tmpMeanPoint.PointID = pointId;
                    tmpMeanPoint.Location.x /= (double)cnt;
                    tmpMeanPoint.Location.y /= (double)cnt;
                    tmpMeanPoint.Location.z /= (double)cnt;
                    tmpMeanPoint.Direction.i /= (double)cnt;
                    tmpMeanPoint.Direction.j /= (double)cnt;
                    tmpMeanPoint.Direction.k /= (double)cnt;
                    // If the first point's ID is not 0, this branch runs with cnt 0. The zero sums
                    // then divide to NaN, this guard drops that entry, and the reset clears it.
                    if (cnt > 0)
                    {
                        tmpCorrProbePoints2.Add(tmpMeanPoint);
                    }
                    cnt = 0;
                    tmpMeanPoint.Location.x = 0.0;
                    tmpMeanPoint.Location.y = 0.0;
                    tmpMeanPoint.Location.z = 0.0;
                    tmpMeanPoint.Direction.i = 0.0;
                    tmpMeanPoint.Direction.j = 0.0;
                    tmpMeanPoint.Direction.k = 0.0;
                    // Starts the next run with this point's ID. The point is added to the sums
                    // just below.
                    pointId = spherePoints[i].PointID;
                }
                tmpMeanPoint.Location.x += spherePoints[i].Location.x;
                tmpMeanPoint.Location.y += spherePoints[i].Location.y;
                tmpMeanPoint.Location.z += spherePoints[i].Location.z;
                tmpMeanPoint.Direction.i += spherePoints[i].Direction.i;
                tmpMeanPoint.Direction.j += spherePoints[i].Direction.j;
                tmpMeanPoint.Direction.k += spherePoints[i].Direction.k;
                cnt++;
            }
            //dernier point
            tmpMeanPoint.PointID = pointId;
            // The loop never closes the final run, so it is divided and added here without the cnt
            // check.
            tmpMeanPoint.Location.x /= (double)cnt;
            tmpMeanPoint.Location.y /= (double)cnt;
            tmpMeanPoint.Location.z /= (double)cnt;
            tmpMeanPoint.Direction.i /= (double)cnt;
            tmpMeanPoint.Direction.j /= (double)cnt;
            tmpMeanPoint.Direction.k /= (double)cnt;
            tmpCorrProbePoints2.Add(tmpMeanPoint);
            // The raw scan points are replaced by one mean point per pose, so Execute compensates
            // and fits one point for each pose scanned.
            spherePoints.Clear();
            spherePoints.AddRange(tmpCorrProbePoints2);
            return CALIB_RETURN_CODE.CALIB_OK;            
        }
    }
}
