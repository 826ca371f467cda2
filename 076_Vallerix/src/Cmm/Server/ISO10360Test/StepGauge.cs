/*
 * Models a step gauge as a rail carrying equal blocks separated by equal gaps, placed by a
 * coordinate system, and builds a probing path along it. CalcTouchPath is the entry point:
 * GetMeasurementLine gives a line beside the blocks at touch depth, and GetMeasurementPositions
 * picks config.Steps positions from the full list. The private Move and Measure helpers then
 * append position and touch points to the path, passing the current location along through a ref
 * argument. A bidirectional run adds a way back that touches the opposite block faces, and the
 * finished pass is repeated RepetitionCount times.
 */
using System;
using Vallerix.Cmm.Server.Devices.Interface;
using System.Collections.Generic;
using Vallerix.Math.Geometry;

namespace Vallerix.Cmm.Server.ISO10360Test
{
    public class StepGauge
    {
        /// <summary>
        /// Must be set before CalcTouchPath, because GetMeasurementLine reads its origin and axes
        /// directly.
        /// </summary>
        public Coord3d CoordinateSystem;
        public int BlockCount { get { return Block.Count; } }
        public GaugeRail Rail;
        public GaugeBlocks Block;
        /// <summary>
        /// Clearance added to the touch depth when the probe rises between blocks.
        /// </summary>
        public double SafeDistance = 10;
        public Vector3d SafeMoveDirection = Vector3d.zAxis;
        /// <summary>
        /// A default of 20 gives a temperature factor of exactly 1 in
        /// GetAvailableMeasurementPositions.
        /// </summary>
        public double Temperature = 20;
        public double TempCoef;

        /// <summary>
        /// Block count is floor(rail / (block + gap)); for example rail 420, block 8 and gap 12
        /// give floor(420 / 20) = 21.
        /// </summary>
        public StepGauge(double rl, double bw, double bl, double gl,
                         Coord3d cs)
        {
            CoordinateSystem = cs;
            Rail.Length = rl;
            Block.Width = bw;
            Block.Length = bl;
            Block.Gap = gl;
            Block.Count = (int)(System.Math.Floor(rl / (bl + gl)));
        }

        public StepGauge(double rl, double bw, double bl, double gl,
                         Plane3d refplane, Line3d refline, Point3d refpoint)
        {
            CoordinateSystem = new Coord3d(refplane, refline, refpoint);
            Rail.Length = rl;
            Block.Width = bw;
            Block.Length = bl;
            Block.Gap = gl;
            Block.Count = (int)(System.Math.Floor(rl / (bl + gl)));
        }

        /// <summary>
        /// The coordinate system is built only when the given X and Y axes are orthogonal.
        /// Otherwise, or on any exception, it stays null and callers must check it before building
        /// a path.
        /// </summary>
        public StepGauge(tStepGauge sg)
        {
            try
            {
                Vector3d xax = new Vector3d(sg.LocationX.I, sg.LocationX.J, sg.LocationX.K);
                Vector3d yax = new Vector3d(sg.LocationY.I, sg.LocationY.J, sg.LocationY.K);
                CoordinateSystem = null;
                if (xax.IsOrthogonalTo(yax))
                {
                    CoordinateSystem = new Coord3d(new Point3d(sg.LocationOrigin.I, sg.LocationOrigin.J, sg.LocationOrigin.K), xax, yax);
                }
            }
            catch
            {
                CoordinateSystem = null;
            }

            Rail.Length = sg.GaugeLength;
            Block.Width = sg.BlockWidth;
            Block.Length = sg.BlockLength;
            Block.Gap = sg.BlockDistance;
            // Same pitch rule as the other constructors; a zero sum of block length and block
            // distance gives a non-finite quotient.
            Block.Count = (int)(System.Math.Floor(sg.GaugeLength / (sg.BlockLength + sg.BlockDistance)));
            SafeDistance = sg.SafeDistance;
            SafeMoveDirection = new Vector3d(sg.SafeDirection.I, sg.SafeDirection.J, sg.SafeDirection.K);
            Temperature = sg.Temperature;
            TempCoef = sg.TempCoef;
        }

        /// <summary>
        /// Returns the measurement line in a given depth.
        /// </summary>
        public bool GetMeasurementLine(double depth, ref Line3d measline,
                                       ref Point3d startpoint)
        {
            // Shifts the origin half a block width along X, to the middle of the blocks across
            // their width, and depth along -Z. The line then runs along Y. For example, width 20
            // and depth 6.5 give origin + 10·X − 6.5·Z. The method returns true in every case.
            Point3d orig = CoordinateSystem.Origin;
            orig = orig.Translate(CoordinateSystem.Xaxis * 0.5 * Block.Width);
            orig = orig.Translate(-CoordinateSystem.Zaxis * depth);

            measline = new Line3d(orig, CoordinateSystem.Yaxis);
            startpoint = orig;

            return true;
        }

        /// <summary>
        /// Keeps the first and last available positions and fills the inner ones at floor(i·dist),
        /// where dist = available count / nsteps. The same indices are used for both lists. For
        /// example, 21 available and nsteps 5 give dist 4.2 and indices 0, 4, 8, 12, 20. With
        /// nsteps 1 the lists still get two entries, the first and the last.
        /// </summary>
        public ISO10360_RETURN_CODE GetMeasurementPositions(int nsteps, ref List<Tuple<int, double>> uniDirMeasPos, ref List<Tuple<int, double>> biDirMeasPos)
        {
            List<Tuple<int, double>> availUniDirMeasPos = null;
            List<Tuple<int, double>> availBiDirMeasPos = null;
            GetAvailableMeasurementPositions(ref availUniDirMeasPos, ref availBiDirMeasPos);

            if (availUniDirMeasPos == null) return ISO10360_RETURN_CODE.ISO10360_RC_ERR_NOT_APPLICABLE;
            if (availBiDirMeasPos == null) return ISO10360_RETURN_CODE.ISO10360_RC_ERR_NOT_APPLICABLE;

            // Fails when the gauge has fewer positions than the requested steps.
            if (availUniDirMeasPos.Count < nsteps)
                return ISO10360_RETURN_CODE.ISO10360_RC_ERR_REPETITION_COUNT;
            if (availBiDirMeasPos.Count < nsteps)
                return ISO10360_RETURN_CODE.ISO10360_RC_ERR_REPETITION_COUNT;

            // Cast to double so the spacing keeps its fraction; integer division would cluster the
            // picks toward the start.
            double dist = (double)availUniDirMeasPos.Count / nsteps;
            uniDirMeasPos = new List<Tuple<int, double>>();
            biDirMeasPos = new List<Tuple<int, double>>();
            uniDirMeasPos.Add(availUniDirMeasPos[0]);
            biDirMeasPos.Add(availBiDirMeasPos[0]);
            for (int i = 1; i < (nsteps - 1); i++)
            {
                int ind = (int)System.Math.Floor(i * dist);
                uniDirMeasPos.Add(availUniDirMeasPos[ind]);
                biDirMeasPos.Add(availBiDirMeasPos[ind]);
            }
            uniDirMeasPos.Add(availUniDirMeasPos[availUniDirMeasPos.Count - 1]);
            biDirMeasPos.Add(availBiDirMeasPos[availBiDirMeasPos.Count - 1]);

            return ISO10360_RETURN_CODE.ISO10360_RC_OK;
        }

        /// <summary>
        /// Builds each list as (step index, position × temperature factor) pairs. Unidirectional
        /// positions are start faces at k·(block + gap). Bidirectional positions are far faces at
        /// block + k·(block + gap). For example, rail 100, block 8 and gap 12 give 0, 20, 40, 60,
        /// 80 and 8, 28, 48, 68, 88.
        /// </summary>
        private void GetAvailableMeasurementPositions(ref List<Tuple<int, double>> availableUniDirMeasPos, ref List<Tuple<int, double>> availableBiDirMeasPos)
        {
            availableUniDirMeasPos = new List<Tuple<int, double>>();
            availableBiDirMeasPos = new List<Tuple<int, double>>();
            int cnt = 0;
            double mpos = 0;

            // TempCoef is applied per million and relative to 20 degrees, e.g. coef 11.5 at 25
            // degrees gives 1 + 11.5*5/1000000 = 1.0000575.
            double tempFac = 1 + TempCoef * (Temperature - 20) / 1000000.0d;

            // Added before the loop so the list always holds at least the zero position.
            availableUniDirMeasPos.Add(new Tuple<int, double>(cnt, mpos * tempFac));

            while (mpos < this.Rail.Length)
            {
                ++cnt;
                mpos += this.Block.Length + this.Block.Gap;
                // Uses >=, so a start face lying exactly at the rail end is dropped.
                if (mpos >= this.Rail.Length)
                    break;
                else
                    availableUniDirMeasPos.Add(new Tuple<int, double>(cnt, mpos * tempFac));
            }

            cnt = 0;
            // Bidirectional positions begin at the far face of the first block.
            mpos = 0 + this.Block.Length;

            availableBiDirMeasPos.Add(new Tuple<int, double>(cnt, mpos * tempFac));

            while (mpos < this.Rail.Length)
            {
                ++cnt;
                mpos += this.Block.Gap + this.Block.Length;
                // Uses >, so a far face ending exactly at the rail end is kept.
                if (mpos > this.Rail.Length)
                    break;
                else
                    availableBiDirMeasPos.Add(new Tuple<int, double>(cnt, mpos * tempFac));
            }
        }

        /// <summary>
        /// The rise direction between touches is taken from the coordinate system's Z axis.
        /// </summary>
        private Vector3d GetSafeDirectionVector()
        {
            return this.CoordinateSystem.Zaxis.Copy();
        }

        /// <summary>
        /// Fills the caller's position lists through GetMeasurementPositions and replaces path with
        /// a new array. If position selection fails, the error is returned and path is left empty.
        /// </summary>
        public ISO10360_RETURN_CODE CalcTouchPath(tISO10360Config config,
                                                  tTool tool,
                                                  ref List<Tuple<int, double>> uniDirMeasPos,
                                                  ref List<Tuple<int, double>> biDirMeasPos,
                                                  ref TTheoreticalPointArray path)
        {
            path = new TTheoreticalPointArray();

            double toolRadius = tool.TipRadius;
            // Approach and back-off offset; for example, tip radius 1.5 gives 4.5, and each touch
            // target then lies 6.5 beyond the pre-touch location.
            double distance = 3 * toolRadius;

            #region #### DEBUG #### LOG FILE
            StreamWriterFormat swf = null;
            #endregion

            double depth = config.TouchDepth + tool.TipRadius;

            Line3d measurementLine = null;
            Point3d startPoint = null;
            GetMeasurementLine(depth, ref measurementLine, ref startPoint);

            #region #### DEBUG #### LOG FILE
            if (swf != null)
            {
                swf.WriteLine("Path Measure Line LN(point/direction)\t{0}\t{1}\t{2}\t{3}\t{4}\t{5}", measurementLine.Point.X, measurementLine.Point.Y, measurementLine.Point.Z, measurementLine.Direction.X, measurementLine.Direction.Y, measurementLine.Direction.Z);
                swf.WriteLine("Path Start Point PT(point)\t{0}\t{1}\t{2}", startPoint.X, startPoint.Y, startPoint.Z);
            }
            #endregion

            ISO10360_RETURN_CODE rc = GetMeasurementPositions(config.Steps, ref uniDirMeasPos, ref biDirMeasPos);
            if (rc != ISO10360_RETURN_CODE.ISO10360_RC_OK)
                return rc;

            TDirection measurementDirection = Conversion.ToTDirection(measurementLine.Direction);
            TDirection safeDirection = Conversion.ToTDirection(GetSafeDirectionVector());
            TLocation start = Conversion.ToTLocation(startPoint);
            TLocation targetLocation = start;

            // First pass: rise to safe height and back off against the measurement direction, drop
            // onto the line, then touch the first block.
            MoveToStartPosition(start, measurementDirection, distance, safeDirection, config.TouchDepth + SafeDistance, ref targetLocation, ref path);
            MoveToMeasurementPosition(safeDirection, measurementLine, ref targetLocation, ref path);
            MeasureAtBlock(measurementDirection, distance, ref path, ref targetLocation);

            double lastPos = 0;
            // Each step moves by the gap between consecutive picked positions; for example,
            // positions 0 and 80 give an 80 move along the measurement direction.
            for (int i = 1; i < config.Steps; ++i)
            {
                Tuple<int, double> dataPos = uniDirMeasPos[i];
                Tuple<int, double> lastDataPos = uniDirMeasPos[i - 1];
                double moveLength = dataPos.Item2 - lastDataPos.Item2;

                // Rises by TouchDepth + SafeDistance from the current location before travelling,
                // so the probe passes over the blocks.
                MoveToSafePosition(safeDirection, config.TouchDepth + SafeDistance, ref targetLocation, ref path);
                MoveAlongBlocks(measurementDirection, moveLength, ref targetLocation, ref path);
                MoveToMeasurementPosition(safeDirection, measurementLine, ref targetLocation, ref path);
                MeasureAtBlock(measurementDirection, distance, ref path, ref targetLocation);

                // Records the last visited position for the closing retreat of the bidirectional
                // run.
                lastPos = dataPos.Item2;
            }

            // Snapshots the finished pass and appends it RepetitionCount − 1 more times, so 3
            // gives three copies and 0 or 1 gives one. The copies repeat the same absolute
            // coordinates, including the opening move.
            TTheoreticalPointArray repeatition = new TTheoreticalPointArray();
            if (!config.Bidirectional)
            {
                foreach (TTheoreticalPoint p in path)
                {
                    repeatition.Add(p);
                }
                for (int r = 1; r < config.RepetitionCount; ++r)
                {
                    foreach (TTheoreticalPoint p in repeatition)
                    {
                        path.Add(p);
                    }
                }

                #region #### DEBUG #### LOG FILE
                if (swf != null)
                    for (int i = 0; i < path.Count; ++i)
                    {
                        TTheoreticalPoint p = path[i];
                        swf.WriteLine("Path Point PT{0}(point/direction/kind)\t{1}\t{2}\t{3}\t{4}\t{5}\t{6}\t{7}", i, p.Location.x, p.Location.y, p.Location.z, p.Direction.i, p.Direction.j, p.Direction.k, (int)p.kind);
                    }
                #endregion
                return ISO10360_RETURN_CODE.ISO10360_RC_OK;
            }

            #region Add way back

            // Goes over the last block and down behind it, so the next touch hits the opposite
            // face along the reversed direction.
            MoveAroundBlock(safeDirection, measurementDirection, measurementLine, config.TouchDepth, distance, SafeDistance, ref path, ref targetLocation);
            MeasureAtBlock(-measurementDirection, distance, ref path, ref targetLocation);

            // Walks the bidirectional positions backward. Each moveLength is negative, for example
            // 68 − 88 = −20, so negating it gives a 20 move along −measurementDirection.
            for (int i = config.Steps - 2; i >= 0; --i)
            {
                Tuple<int, double> dataPos = biDirMeasPos[i];
                Tuple<int, double> lastDataPos = biDirMeasPos[i + 1];
                double moveLength = dataPos.Item2 - lastDataPos.Item2;

                MoveToSafePosition(safeDirection, config.TouchDepth + SafeDistance, ref targetLocation, ref path);
                MoveAlongBlocks(-measurementDirection, -moveLength, ref targetLocation, ref path);
                MoveToMeasurementPosition(safeDirection, measurementLine, ref targetLocation, ref path);
                MeasureAtBlock(-measurementDirection, distance, ref path, ref targetLocation);

                lastPos = dataPos.Item2;
            }

            MoveToSafePosition(safeDirection, config.TouchDepth + SafeDistance, ref targetLocation, ref path);
            // Retreats past the first touched face by the clearance on both sides; for example,
            // lastPos 8 and distance 4.5 give 17.
            MoveAlongBlocks(-measurementDirection, System.Math.Abs(lastPos) + (2 * distance), ref targetLocation, ref path);

            #endregion

            // Reached only for bidirectional runs, so repeatition is still empty here.
            foreach (TTheoreticalPoint p in path)
            {
                repeatition.Add(p);
            }
            for (int r = 1; r < config.RepetitionCount; ++r)
            {
                foreach (TTheoreticalPoint p in repeatition)
                {
                    path.Add(p);
                }
            }

            #region #### DEBUG #### LOG FILE

            if (swf != null)
                for (int i = 0; i < path.Count; ++i)
                {
                    TTheoreticalPoint p = path[i];
                    swf.WriteLine("Path Point PT{0}(point/direction/kind)\t{1}\t{2}\t{3}\t{4}\t{5}\t{6}\t{7}", i, p.Location.x, p.Location.y, p.Location.z, p.Direction.i, p.Direction.j, p.Direction.k, (int)p.kind);
                }
            #endregion

            return ISO10360_RETURN_CODE.ISO10360_RC_OK;
        }

        /// <summary>
        /// Applies two moves but records only the final location, with the measurement direction as
        /// its approach.
        /// </summary>
        private void MoveToStartPosition(TLocation startLoc,
                                         TDirection measDir,
                                         double moveDistance,
                                         TDirection safeDir,
                                         double safeDistance,
                                         ref TLocation targetLocation,
                                         ref TTheoreticalPointArray path)
        {
            targetLocation = startLoc.Move(safeDir, safeDistance);
            targetLocation = targetLocation.Move(-measDir, moveDistance);

            path.Add(new TTheoreticalPoint(TPointKind.pkPos, targetLocation, measDir));
        }

        private void MoveToSafePosition(TDirection safeDir,
                                        double safeDistance,
                                        ref TLocation targetLocation,
                                        ref TTheoreticalPointArray path)
        {
            targetLocation = targetLocation.Move(safeDir, safeDistance);

            path.Add(new TTheoreticalPoint(TPointKind.pkPos, targetLocation, safeDir));
        }

        /// <summary>
        /// Projecting onto the measurement line drops the probe back to touch depth while keeping
        /// its position along the blocks.
        /// </summary>
        private void MoveToMeasurementPosition(TDirection safeDir,
                                               Line3d measLine,
                                               ref TLocation targetLocation,
                                               ref TTheoreticalPointArray path)
        {
            Point3d loc = Conversion.ToPoint3d(targetLocation);
            Point3d meas = loc.ProjectionTo(measLine);
            targetLocation = Conversion.ToTLocation(meas);

            path.Add(new TTheoreticalPoint(TPointKind.pkPos, targetLocation, -safeDir));
        }

        private void MoveAlongGap(TDirection measDir,
                                  double moveDistance,
                                  ref TLocation targetLocation,
                                  ref TTheoreticalPointArray path)
        {
            // Covers the gap minus the clearance on both sides; for example, gap 12 and
            // moveDistance 4.5 give 3.
            targetLocation = targetLocation.Move(measDir, this.Block.Gap - (2 * moveDistance));

            path.Add(new TTheoreticalPoint(TPointKind.pkPos, targetLocation, measDir));
        }

        private void MoveAlongBlocks(TDirection measDir,
                                     double distance,
                                     ref TLocation targetLocation,
                                     ref TTheoreticalPointArray path)
        {
            targetLocation = targetLocation.Move(measDir, distance);
            path.Add(new TTheoreticalPoint(TPointKind.pkPos, targetLocation, measDir));
        }

        /// <summary>
        /// Rises, travels forward by block length + 2·moveDistance (for example 8 + 9 = 17) to
        /// clear the block, then projects down onto the measurement line.
        /// </summary>
        private void MoveAroundBlock(TDirection safeDir,
                                     TDirection measDir,
                                     Line3d measLine,
                                     double touchDepth,
                                     double moveDistance,
                                     double safeDistance,
                                     ref TTheoreticalPointArray path,
                                     ref TLocation targetLocation)
        {
            targetLocation = targetLocation.Move(safeDir, touchDepth + safeDistance);

            path.Add(new TTheoreticalPoint(TPointKind.pkPos, targetLocation, safeDir));

            targetLocation = targetLocation.Move(measDir, Block.Length + (2 * moveDistance));

            path.Add(new TTheoreticalPoint(TPointKind.pkPos, targetLocation, measDir));

            Point3d loc = Conversion.ToPoint3d(targetLocation);
            Point3d meas = loc.ProjectionTo(measLine);
            targetLocation = Conversion.ToTLocation(meas);

            path.Add(new TTheoreticalPoint(TPointKind.pkPos, targetLocation, -safeDir));
        }

        /// <summary>
        /// Records a touch point moveDistance + 2 ahead, then restores the location so the next
        /// move starts from the pre-touch point.
        /// </summary>
        private void MeasureAtBlock(TDirection measDir,
                                    double moveDistance,
                                    ref TTheoreticalPointArray path,
                                    ref TLocation targetLocation)
        {
            var tempLoc = targetLocation;

            targetLocation = targetLocation.Move(measDir, moveDistance + 2.0);

            path.Add(new TTheoreticalPoint(TPointKind.pkTouch, targetLocation, measDir));

            targetLocation = tempLoc;
        }
    }
}
