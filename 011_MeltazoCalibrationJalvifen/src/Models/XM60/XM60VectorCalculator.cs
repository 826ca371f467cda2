/*
 * Estimates a unit direction of travel from a list of readings. DetermineNominalDirection points
 * from the first reading to the reading farthest from it. LeastSquaresFit returns ±Z directly when
 * Z dominates that direction. Otherwise it fits y = m·x + c through the Tx/Ty of readings that
 * have moved, then returns the normalised vector between the first and farthest points projected
 * onto that line, with Z zero.
 */
using Meltazo.Calibration.Devices.XM;
using System;
using System.Collections.Generic;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Windows.Media.Media3D;

namespace Meltazo.Calibration.Jalvifen.Models.XM60
{
    public sealed class XM60VectorCalculator
    {
        /// <summary>
        /// Readings whose position, dotted with the nominal direction, has a magnitude at or below
        /// this are left out of the line fit.
        /// </summary>
        private const double MinimumMovement = 20.0e-06;

        private XM60VectorCalculator()
        {
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public static Vector3D LeastSquaresFit(IList<XM60Reading> readings)
        {
            Guard.ArgumentNotNull(readings);

            if (readings.Count < 2)
            {
                throw new InvalidOperationException("Need at least 2 readings to calculate direction");
            }

            var axisDirection = DetermineNominalDirection(readings);
            // Example: a nominal direction of (0.1, 0.2, 0.97) returns (0, 0, 1) without fitting.
            // If Z only ties with X or Y, the fit is used.
            if (Math.Abs(axisDirection.Z) > Math.Abs(axisDirection.X) && Math.Abs(axisDirection.Z) > Math.Abs(axisDirection.Y))
            {
                return new Vector3D(0.0, 0.0, Math.Sign(axisDirection.Z));
            }

            IList<XM60Reading> movingReadings = new List<XM60Reading>();
            foreach (var reading in readings)
            {
                if (Math.Abs(Vector3D.DotProduct(reading.ToVector3D(), axisDirection)) > MinimumMovement)
                {
                    movingReadings.Add(reading);
                }
            }

            var sumx = movingReadings.Sum(x => x.Tx);
            var sumy = movingReadings.Sum(x => x.Ty);
            var sumxy = movingReadings.Sum(x => x.Tx * x.Ty);
            var sumxx = movingReadings.Sum(x => x.Tx * x.Tx);

            // Also covers zero or one moving reading. With N = 0 every sum is 0, and with one
            // reading N·sumxx equals sumx², so the result is ±Y, or a zero vector if the nominal Y
            // is 0.
            if (Math.Abs(movingReadings.Count * sumxx - sumx * sumx) <= 1e-12)
            {
                return new Vector3D(0.0, Math.Sign(axisDirection.Y), 0.0);
            }

            // m = N.sum(xy) - sum(x).sum(y) / N.sum(xx) - sum(x)2
            var multiplier = (movingReadings.Count * sumxy - sumx * sumy) / (movingReadings.Count * sumxx - sumx * sumx);

            // y-intercept
            // c = sum(y) - m.sum(x) / N
            var yIntercept = (sumy - multiplier * sumx) / movingReadings.Count;
            // Start and end come from all readings, not just the moving ones; only their X values
            // are kept and Y is taken from the fitted line.
            var start = readings.First().ToPoint3D();
            var end = readings.Select(x => x.ToPoint3D()).Aggregate((p1, p2) => (p1 - start).Length > (p2 - start).Length ? p1 : p2);
            var startInLine = new Point3D(start.X, multiplier * start.X + yIntercept, 0.0);
            var endInLine = new Point3D(end.X, multiplier * end.X + yIntercept, 0.0);
            var result = endInLine - startInLine;
            result.Normalize();

            return result;
        }

        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public static Vector3D DetermineNominalDirection(IList<XM60Reading> readings)
        {
            Guard.ArgumentNotNull(readings);

            if (readings.Count < 2)
            {
                throw new InvalidOperationException("Need at least 2 readings to calculate direction");
            }

            var start = readings.First().ToPoint3D();
            // On equal distances the Aggregate keeps the earlier reading, so the first farthest
            // reading is used.
            var directionVector = readings.Select(x => x.ToPoint3D()).Aggregate((p1, p2) => (p1 - start).Length > (p2 - start).Length ? p1 : p2) - start;
            directionVector.Normalize();
            return directionVector;
        }
    }
}
