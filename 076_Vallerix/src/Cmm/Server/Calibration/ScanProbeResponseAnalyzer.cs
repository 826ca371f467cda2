/*
 * Works on scan probe calibration data held as measured points whose direction components carry
 * deflection values. Points are first shifted by a home deflection and a sphere centre. Each
 * direction is then mapped through the negated rows 1 to 3, columns 0 to 2 of a coefficient matrix
 * to get a deflection magnitude. The point with the largest magnitude splits the scan into an
 * inward run before it and an outward run from it, and each run is binned into equal deflection
 * ranges. A separate helper fits a straight line to a slice of two arrays.
 */
using Vallerix.Collections;
using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Cmm.Server.Devices.Interface;
using Vallerix.Math.Geometry;

using System;
using System.Collections.Generic;

namespace Vallerix.Cmm.Server.Calibration
{

    public class ScanProbeResponseAnalyzer
    {
        /// <summary>
        /// Translates each given point given so that all the points are relative to the origin.
        /// </summary>
        public static bool AdjustOffsets(ref TMeasuredPointArray points, tDeflection homeDeflection, TLocation sphereCenter)
        {
            // An empty array returns false and leaves the points unchanged.
            if (points.Count < 1)
                return false;

            for (int i = 0; i < points.Count; i++)
            {
                // Each field is computed from the value still stored at points[i], and the result
                // is written back at the same index.
                TMeasuredPoint mp = points[i];
                mp.Direction.i = points[i].Direction.i - homeDeflection.P;
                mp.Direction.j = points[i].Direction.j - homeDeflection.Q;
                mp.Direction.k = points[i].Direction.k - homeDeflection.R;
                mp.Location.x = points[i].Location.x - sphereCenter.x;
                mp.Location.y = points[i].Location.y - sphereCenter.y;
                mp.Location.z = points[i].Location.z - sphereCenter.z;
                points[i] = mp;
            }
            return true;
        }

        /// <summary>
        /// Returns the index of the point with the largest mapped deflection and writes that
        /// magnitude to max_deflection; an empty array returns -1 without touching max_deflection.
        /// </summary>
        public static int GetMaximumDeflectionID(TMeasuredPointArray points, tPolynomialCoefficients matrix, ref double max_deflection)
        {
            if (points.Count < 1)
                return -1;

            double fX, fY, fZ, temp;
            // max starts at 0 and the test is strict, so if every magnitude is 0 the result is -1
            // with max_deflection 0, and on ties the earliest index wins.
            double max = 0;
            int max_index = -1;
            for (int i = 0; i < points.Count; i++)
            {
                TMeasuredPoint mp = points[i];

                // Row 0 of the matrix is not read; only its negated rows 1 to 3 act on the
                // direction.
                fX = (mp.Direction.i) * (-matrix[1, 0]) +
                    (mp.Direction.j) * (-matrix[2, 0]) +
                    (mp.Direction.k) * (-matrix[3, 0]);

                fY = (mp.Direction.i) * (-matrix[1, 1]) +
                    (mp.Direction.j) * (-matrix[2, 1]) +
                    (mp.Direction.k) * (-matrix[3, 1]);

                fZ = (mp.Direction.i) * (-matrix[1, 2]) +
                    (mp.Direction.j) * (-matrix[2, 2]) +
                    (mp.Direction.k) * (-matrix[3, 2]);
                temp = SpaceUtils.sqrt(fX * fX + fY * fY + fZ * fZ);

                if (temp > max)
                {
                    max = temp;
                    max_index = i;
                }
            }

            max_deflection = max;
            return max_index;
        }

        public static bool SubdivideDeflectionRanges(TMeasuredPointArray points, tPolynomialCoefficients matrix, double startDeflection, double deflectionStep, ref Queue<Tuple<double, double, bool, TMeasuredPointArray>> result)
        {
            if (points.Count < 1)
                return false;

            double fX, fY, fZ, temp;
            double maxDeflection = 0;
            int foundTouchpointIndex = GetMaximumDeflectionID(points, matrix, ref maxDeflection);
            if (foundTouchpointIndex < 0)
                return false;

            // find number of lists to make
            int rangeCount = (int)((maxDeflection - startDeflection) / deflectionStep) + 1;
            // A peak well below startDeflection, such as 0.0 with start 0.5 and step 0.1, gives -5
            // + 1 = -4 and fails here.
            if (rangeCount < 0)
                return false;

            // make the lists
            TMeasuredPointList[] inwardPoints = new TMeasuredPointList[rangeCount];
            TMeasuredPointList[] outwardPoints = new TMeasuredPointList[rangeCount];
            for (int i = 0; i < rangeCount; i++)
            {
                inwardPoints[i] = new TMeasuredPointList();
                outwardPoints[i] = new TMeasuredPointList();
            }

            // sort the points using the ranges
            for (int i = 0; i < points.Count; i++)
            {
                TMeasuredPoint mp = points[i];

                fX = (mp.Direction.i) * (-matrix[1, 0]) +
                    (mp.Direction.j) * (-matrix[2, 0]) +
                    (mp.Direction.k) * (-matrix[3, 0]);

                fY = (mp.Direction.i) * (-matrix[1, 1]) +
                    (mp.Direction.j) * (-matrix[2, 1]) +
                    (mp.Direction.k) * (-matrix[3, 1]);

                fZ = (mp.Direction.i) * (-matrix[1, 2]) +
                    (mp.Direction.j) * (-matrix[2, 2]) +
                    (mp.Direction.k) * (-matrix[3, 2]);

                temp = SpaceUtils.sqrt(fX * fX + fY * fY + fZ * fZ);

                // Inward points still below the start of the first bin are dropped.
                if (temp < startDeflection && i < foundTouchpointIndex)
                    continue;

                double index = (temp - startDeflection) / deflectionStep;
                // A ratio that is only slightly negative is kept and truncates to bin 0. Since no
                // magnitude exceeds the peak, the bin index never passes rangeCount - 1.
                if (index < -1e-6)
                    continue;

                // Points before the peak index are inward; the peak itself and the points after it
                // are outward.
                if (i < foundTouchpointIndex)
                    inwardPoints[(int)index].Add(mp);
                else
                    outwardPoints[(int)index].Add(mp);
            }
            // put the lists into the tuple queue
            for (int i = 0; i < inwardPoints.Length; i++)
            {
                // Inward bins are queued from low to high deflection and outward bins from high to
                // low, so the queue follows the scan rising to the peak and falling back. Each
                // tuple holds the lower bound, the upper bound, the inward flag and the points.
                result.Enqueue(new Tuple<double, double, bool, TMeasuredPointArray>(
                    (startDeflection + i * deflectionStep), 
                    (startDeflection + (i + 1) * deflectionStep),
                    true,
                    inwardPoints[i].ToArray()));
            }
            for (int i = outwardPoints.Length - 1; i >= 0; i--)
            {
                result.Enqueue(new Tuple<double, double, bool, TMeasuredPointArray>(
                    (startDeflection + i * deflectionStep),
                    (startDeflection + (i + 1) * deflectionStep), 
                    false,
                    outwardPoints[i].ToArray()));
            }
            return true;
        }

        public static bool ExtractDeflectionRange(TMeasuredPointArray points, tPolynomialCoefficients matrix, double minDeflection, double maxDeflection, bool inward, ref TMeasuredPointArray result)
        {
            if (points.Count < 1)
                return false;

            Queue<Tuple<double, double, bool, TMeasuredPointArray>> queueMatches = new Queue<Tuple<double, double, bool, TMeasuredPointArray>>();

            // do the subdividing
            double divisions = maxDeflection - minDeflection;
            if (!SubdivideDeflectionRanges(points, matrix, minDeflection, divisions, ref queueMatches))
                return false;

            // extract the first matching arm
            while (queueMatches.Count > 0)
            {
                var matched = queueMatches.Dequeue();
                // Item1 within 1e-4 of minDeflection selects bin 0 of the requested direction. The
                // inward bin 0 is first in the queue, while the outward bin 0 is last.
                if (matched.Item3 == inward && !(System.Math.Abs(matched.Item1 - minDeflection) > 1e-4))
                {
                    result = matched.Item4;
                    break;
                }
            }

            // True is also returned when nothing matched, and result is then left as the caller
            // passed it.
            return true;
        }

        /// <summary>
        /// Least-squares fit of a straight line y = slope * x + yintercept over the given index range.
        /// </summary>
        /// <param name="xVals"></param>
        /// <param name="yVals"></param>
        /// <param name="inclusiveStart"></param>
        /// <param name="exclusiveEnd"></param>
        /// <param name="rsquared"></param>
        /// <param name="yintercept"></param>
        /// <param name="slope"></param>
        public static void LinearRegression(double[] xVals, double[] yVals, int inclusiveStart, int exclusiveEnd, out double rsquared, out double yintercept, out double slope)
        {
            double sumOfX = 0;
            double sumOfY = 0;
            double sumOfXSq = 0;
            double sumOfYSq = 0;
            double ssX = 0;
            double sumCodeviates = 0;
            double sCo = 0;
            // The caller must give at least two distinct x values in the range; otherwise ssX is 0
            // or NaN and the outputs are not finite.
            double count = exclusiveEnd - inclusiveStart;

            for (int ctr = inclusiveStart; ctr < exclusiveEnd; ctr++)
            {
                double x = xVals[ctr];
                double y_true = yVals[ctr];
                sumCodeviates += x * y_true;
                sumOfX += x;
                sumOfY += y_true;
                sumOfXSq += x * x;
                sumOfYSq += y_true * y_true;
            }

            // ssX and sCo are the centred sums of squares and of cross products. For x = 0,1,2 and
            // y = 1,3,5, ssX = 5 - 9/3 = 2 and sCo = 13 - 27/3 = 4.
            ssX = sumOfXSq - ((sumOfX * sumOfX) / count);

            double RNumerator = (count * sumCodeviates) - (sumOfX * sumOfY);
            double RDenom = (count * sumOfXSq - (sumOfX * sumOfX)) * (count * sumOfYSq - (sumOfY * sumOfY));
            sCo = sumCodeviates - ((sumOfX * sumOfY) / count);

            double meanOfX = sumOfX / count;
            double meanOfY = sumOfY / count;
            // In the same example the numerator is 39 - 27 = 12 and the product under the root is
            // 6 * 24 = 144, so r = 1.
            double dblR = RNumerator / System.Math.Sqrt(RDenom);

            rsquared = dblR * dblR;
            yintercept = meanOfY - (sCo / ssX) * meanOfX;
            // In the example the slope is 4/2 = 2 and the intercept is 3 - 2*1 = 1.
            slope = sCo / ssX;
        }
    }
}
