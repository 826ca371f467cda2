using System;
using Vallerix.Math.Geometry;
using Vallerix.Cmm.Server.Devices.Interface;

namespace Vallerix.Cmm.Server.ISO10360Test
{
    /// <summary>
    /// Represents a block gauge.
    /// Container for geometry and info necessary to perfor the ISO10360-test
    /// </summary>
    public class BlockGauge
    {
        /// <summary>
        /// Gets or sets the length of the gauge.
        /// </summary>
        public double Length;

        /// <summary>
        /// Gets or sets the width of the gauge.
        /// </summary>
        public double Width;

        /// <summary>
        /// Gets or sets the co-ordinate system related to this gauge
        /// </summary>
        public Coord3d CoordinateSystem;

        /// <summary>
        /// Gets or sets the distance that the gauge must be clobbered during a safe move.
        /// </summary>
        public double SafeDistance = 10;

        /// <summary>
        /// Gets or sets the safe move direction.
        /// </summary>
        public Vector3d SafeMoveDirection = Vector3d.zAxis;

        /// <summary>
        /// Gets or sets the temperature at which the gauge was measured(degree Celsius).
        /// </summary>
        public double Temperature = 20;

        /// <summary>
        /// Gets or sets the temperature coefficient of the gauge.
        /// </summary>
        public double TempCoef;

        /// <summary>
        /// Creates a gauge with the given width and length.
        /// </summary>
        public BlockGauge(double bw, double bl, Coord3d cs)
        {
            CoordinateSystem = cs;
            Width = bw;
            Length = bl;
        }
        /// <summary>
        /// Creates a gauge with the given width and length.
        /// </summary>
        /// <param name="rl">Reference length.</param>
        /// <param name="bw">Block width.</param>
        /// <param name="bl">Block length.</param>
        /// <param name="gl">Gage length.</param>
        /// <param name="refplane">Reference plane.</param>
        /// <param name="refline">Reference line.</param>
        /// <param name="refpoint">Reference point.</param>
        public BlockGauge(double rl, double bw, double bl, double gl, Plane3d refplane, Line3d refline, Point3d refpoint)
        {
            CoordinateSystem = new Coord3d(refplane, refline, refpoint, "");
            Width = bw;
            Length = bl;
        }

        /// <summary>
        /// Creates a gauge with the properties in the given tBlockGauge
        /// </summary>
        public BlockGauge(tBlockGauge sg)
        {
            try
            {
                Vector3d locx = new Vector3d(sg.LocationX.I, sg.LocationX.J, sg.LocationX.K);
                 Vector3d locy = new Vector3d(sg.LocationY.I, sg.LocationY.J, sg.LocationY.K);
                 CoordinateSystem = null;
                // The coordinate system is built only from orthogonal axes. Otherwise it stays
                // null.
                if (locx.IsOrthogonalTo(locy))
                    CoordinateSystem = new Coord3d(new Point3d(sg.LocationOrigin.I, sg.LocationOrigin.J, sg.LocationOrigin.K), locx, locy, "");
            }
            catch
            {
                CoordinateSystem = null;
            }
            Width = sg.Width;
            Length = sg.Length;
            SafeDistance = sg.SafeDistance;
            SafeMoveDirection = new Vector3d(sg.SafeDirection.I, sg.SafeDirection.J, sg.SafeDirection.K);
            Temperature = sg.Temperature;
            TempCoef = sg.TempCoef;
        }
        /// <summary>
        /// Gets the measurement line running through the middle of the necessary depth down in the block gauge.
        /// </summary>
        /// <param name="depth">Some block gauges only require two points on their measuring sides(the part that wiill be centered relative to the probe center), in this case
        /// the depth parameter will point to where to take the points relative to the height of the tip diameter of the probe.</param>
        /// <param name="measline">The measurement line</param>
        public bool GetMeasurementLine(double depth, ref Line3d measline)
        {
            // CoordinateSystem must be set before this is called. The tBlockGauge constructor
            // leaves it null when the axes are not orthogonal. The method always returns true.
            Point3d op = CoordinateSystem.Origin;
            // Shifts half the width along X, so the line runs through the middle of the block. For
            // example, a width of 20 puts it 10 from the origin.
            op=op.Translate(CoordinateSystem.Xaxis*0.5*Width);
            // Lowers the line by depth along -Z. CalcTouchPath passes the tip radius, so the
            // touches land at the tip's centre height.
            op=op.Translate(-CoordinateSystem.Zaxis * depth);
            measline = new Line3d(op, CoordinateSystem.Yaxis);
            return true;
        }

        private Vector3d GetSafeDirectionVector()
        {
            // Returns a copy of the gauge's Z axis, so changing the result cannot alter
            // CoordinateSystem.
            return CoordinateSystem.Zaxis.Copy();
        }

        /// <summary>
        /// Calculates the points needed for the block gauge optimized Pmax measurement probing.
        /// </summary>
        /// <param name="config">ZRZConfig object.</param>
        /// <param name="tool">Active tool object</param>
        /// <param name="path">Calculated points</param>
        /// <returns>The return code</returns>
        public ZRZ_RETURN_CODE CalcTouchPath(tZRZConfig config, tTool tool, ref TTheoreticalPointArray path)
        {
            path = new TTheoreticalPointArray();
            double toolRb = tool.TipRadius;
            // The approach and retract distance is three tip radii. For example, a radius of 2
            // gives 6.
            double moveDistance = 3 * toolRb;
            Line3d measLine = null;
            // The depth is the tip radius, so the measurement line sits one radius below the gauge
            // origin plane.
            GetMeasurementLine(tool.TipRadius, ref measLine);
            Point3d startPoint = null;
            // Make sure we take the measurement on the correct z value
            startPoint = new Point3d(measLine.Point.X, measLine.Point.Y, config.Coordinates[0]);

            TDirection measDir = Conversion.ToTDirection(measLine.Direction);
            TDirection safeDir = Conversion.ToTDirection(GetSafeDirectionVector());
            TLocation startLoc = Conversion.ToTLocation(startPoint);
            TLocation targetLocation = startLoc;
            MoveToStartPosition(startLoc, measDir, moveDistance, safeDir, SafeDistance, out targetLocation, ref path);
            MoveToMeasurementPosition(safeDir, measLine, ref targetLocation, ref path);
            MeasureAtBlock(measDir, moveDistance, ref path, ref targetLocation);
            double lastZ = 0;

            // Now handle all the rest of the coordinates
            for (int j = 1; j < config.Coordinates.Length; j++)
            {
                var newZ = new Tuple<int, double>(j, config.Coordinates[j]);
                var prevZ = new Tuple<int, double>(j, config.Coordinates[j - 1]);
                // The step between consecutive positions. For example, coordinates 0, 50, 120 give
                // steps of 50 and 70.
                var deltaZ = newZ.Item2 - prevZ.Item2;
                // Each step retracts first, then moves along, then descends and touches. This
                // order keeps lateral moves at the safe height.
                MoveToSafePosition(safeDir, SafeDistance, ref targetLocation, ref path);
                MoveAlongBlocks(measDir, deltaZ, ref targetLocation, ref path);
                MoveToMeasurementPosition(safeDir, measLine, ref targetLocation, ref path);
                MeasureAtBlock(measDir, moveDistance, ref path, ref targetLocation);
                lastZ = newZ.Item2;
            }
            // Think about bi-directionality
            TTheoreticalPointArray repeatPath = new TTheoreticalPointArray();
            // repeatPath holds a snapshot of a single pass, so each repetition appends one copy of
            // that pass rather than the growing path. A RepetitionCount of 1 or less leaves a
            // single pass.
            if (!config.Bidirectional)
            {
                MoveToSafePosition(safeDir, SafeDistance, ref targetLocation, ref path);
                foreach (TTheoreticalPoint p in path)
                {
                    repeatPath.Add(p);
                }
                for (int j = 1; j < config.RepetitionCount; j++)
                {
                    foreach (TTheoreticalPoint p in repeatPath)
                    {
                        path.Add(p);
                    }
                }
                return ZRZ_RETURN_CODE.RC_NO_ERROR;
            }
            // After the forward pass, the last position is measured again before the return pass
            // begins.
            MoveToSafePosition(safeDir, SafeDistance, ref targetLocation, ref path);
            MoveToMeasurementPosition(safeDir, measLine, ref targetLocation, ref path);
            MeasureAtBlock(measDir, moveDistance, ref path, ref targetLocation);
            // Now handle the rest of the blocks
            for (int j = config.Coordinates.Length - 2; j >= 0; j--)
            {
                var newZ = new Tuple<int, double>(j, config.Coordinates[j]);
                var prevZ = new Tuple<int, double>(j, config.Coordinates[j + 1]);
                var deltaZ = newZ.Item2 - prevZ.Item2;
                MoveToSafePosition(safeDir, SafeDistance, ref targetLocation, ref path);
                // deltaZ is negated together with the direction, so each move covers the same step
                // in reverse.
                MoveAlongBlocks(-measDir, -deltaZ, ref targetLocation, ref path);
                MoveToMeasurementPosition(safeDir, measLine, ref targetLocation, ref path);
                MeasureAtBlock(-measDir, moveDistance, ref path, ref targetLocation);
                lastZ = newZ.Item2;
            }
            MoveToSafePosition(safeDir, SafeDistance, ref targetLocation, ref path);
            // The final move backs away against measDir by the magnitude of lastZ plus two
            // approach distances.
            MoveAlongBlocks(-measDir, System.Math.Abs(lastZ) + 2 * moveDistance, ref targetLocation, ref path);
            foreach (TTheoreticalPoint p in path)
            {
                repeatPath.Add(p);
            }

            // The repetitions copy the full forward and return pass, including the final retract.
            for (int j = 1; j < config.RepetitionCount; j++)
            {
                foreach (TTheoreticalPoint p in repeatPath)
                {
                    path.Add(p);
                }
            }
            return ZRZ_RETURN_CODE.RC_NO_ERROR;
        }

        private void MoveToStartPosition(TLocation startLoc, TDirection measDir, double moveDistance, TDirection safeDir, double safeDistance, out TLocation targetLocation, ref TTheoreticalPointArray path)
        {
            // The start position is lifted by the safe distance and pulled back by moveDistance
            // against measDir. This makes the first touch approach along measDir.
            targetLocation = startLoc.Move(safeDir, safeDistance);
            targetLocation = targetLocation.Move(-measDir, moveDistance);
            path.Add(new TTheoreticalPoint(TPointKind.pkPos, targetLocation, measDir));
        }

        private void MoveToSafePosition(TDirection safeDir, double safeDistance, ref TLocation targetLocation, ref TTheoreticalPointArray path)
        {
            targetLocation = targetLocation.Move(safeDir, safeDistance);
            path.Add(new TTheoreticalPoint(TPointKind.pkPos, targetLocation, safeDir));
        }

        private void MoveToMeasurementPosition(TDirection safeDir, Line3d measLine, ref TLocation targetLocation, ref TTheoreticalPointArray path)
        {
            Point3d tp = Conversion.ToPoint3d(targetLocation);
            // Projecting onto the measurement line brings the probe back down to probing height
            // and onto the line, keeping its position along the line.
            Point3d mp = tp.ProjectionTo(measLine);
            targetLocation = Conversion.ToTLocation(mp);
            path.Add(new TTheoreticalPoint(TPointKind.pkPos, targetLocation, -safeDir));
        }

        private void MoveAlongGap(TDirection measDir, double moveDistance, double step, ref TLocation targetLocation, ref TTheoreticalPointArray path)
        {
            targetLocation = targetLocation.Move(measDir, step - 2 * moveDistance);
            path.Add(new TTheoreticalPoint(TPointKind.pkPos, targetLocation, measDir));
        }

        private void MoveAlongBlocks(TDirection measDir, double distance, ref TLocation targetLocation, ref TTheoreticalPointArray path)
        {
            targetLocation = targetLocation.Move(measDir, distance);
            path.Add(new TTheoreticalPoint(TPointKind.pkPos, targetLocation, measDir));
        }

        private void MeasureAtBlock(TDirection measDir, double moveDistance, ref TTheoreticalPointArray path, ref TLocation targetLocation)
        {
            // The touch is aimed moveDistance + 2 beyond the approach point so the probe reaches
            // the surface before the target. The location is then restored, so the next move
            // starts from the pre-touch position. For example, with a tip radius of 1,
            // moveDistance is 3 and the touch target lies 5 past the approach point.
            TLocation tmp = targetLocation;
            targetLocation = targetLocation.Move(measDir, moveDistance + 2);
            path.Add(new TTheoreticalPoint(TPointKind.pkTouch, targetLocation, measDir));
            targetLocation = tmp;
        }
    }
}
