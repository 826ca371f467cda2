/*
 * Keeps every added value in a list and recomputes the mean over the whole list on each Add, so
 * Average and Count follow all values since construction or the last Clear. Min and Max scan the
 * list on each read, and Spread is their difference once at least two values exist.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;

namespace Vallerix.Math.Statistics
{
    public class Averager
    {
        private List<double> Values;

        public double Average { get; set; }
        public int Count { get; set; }

        public Averager()
        {
            Average = 0.0;
            Count = 0;
            Values = new List<double>();
        }

        /// <summary>
        /// Returns the new mean; e.g. adding 2 then 4 gives 2, then (2 + 4) / 2 = 3.
        /// </summary>
        public double Add(double val)
        {
            Values.Add(val);
            DoAverage();
            return Average;
        }

        private void DoAverage()
        {
            Count = Values.Count;
            Average = 0.0;

            // An empty list leaves Average at 0 and avoids dividing by zero.
            if (Count == 0) return;

            foreach (double x in Values)
            {
                double aval = x;
                Average += aval;
            }
            Average /= (double)Count;
        }

        public double Spread()
        {
            // Fewer than two values report a spread of 0 without scanning for Min and Max.
            if (Values.Count < 2)
                return 0;

            return (Max - Min);
         }

        public double Min
        {
            get
            {
                double min = 9999999.0;

                foreach (double x in Values)
                {
                    double v = x;
                    if (v < min)
                        min = v;
                }
                return min;
            }
        }

        public double Max
        {
            get
            {
                double max = -9999999.0;

                foreach (double x in Values)
                {
                    double v = x;
                    if (v > max)
                        max = v;
                }
                return max;
            }
        }

        /// <summary>
        /// Empties the list and resets both counters together so Average and Count match the
        /// emptied list.
        /// </summary>
        public void Clear()
        {
            Values.Clear();
            Average = 0.0;
            Count = 0;
        }
    }
}
