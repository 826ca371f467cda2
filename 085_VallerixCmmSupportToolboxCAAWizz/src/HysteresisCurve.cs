/*
 * Holds a measured hysteresis curve as positions with their error values, added point by point and
 * read back by index or as ZedGraph point lists for plotting. ApplyOffset shifts every error value
 * by one amount, and GetBranch splits the curve into the points reached while moving forward or
 * backward. Clear empties the curve so the same object can be filled again.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;

using Vallerix.Cmm.Support.Services;
using Vallerix.Cmm.Support.Services.MathClasses;

namespace Vallerix.Cmm.Support.Toolbox.CAAWizzard
{
    class HysteresisCurve
    {
        /// <summary>
        /// Coord[i] and Value[i] form one point; AddPoint appends to both so their lengths stay
        /// equal.
        /// </summary>
        private List<double> Coord = new List<double>();
        private List<double> Value = new List<double>();

        public HysteresisCurve() { }

        public int GetSize()
        {
            // Returns -1 if the lists ever differ in length, so callers must not use the result as
            // a count without checking.
            if (Value.Count != Coord.Count)
                return -1;
            return Value.Count;
        }

        public void AddPoint(double x, double y)
        {
            Coord.Add(x);
            Value.Add(y);
        }

        public void GetPoint(int i, ref double x, ref double y)
        {
            // An index outside 0 to GetSize()-1 throws ArgumentOutOfRangeException from the list.
            x = Coord[i];
            y = Value[i];
        }

        // addiere den Wert des Nulldurchgangs zu alle y-Werten,
        // sodass der Hysteresefehler bei x=0 den Wert 0 annimmt
        public void ApplyOffset(double value)
        {
            for (int i = 0; i < Coord.Count; i++)
                Value[i] = Value[i] + value;
        }

        public ZedGraph.PointPairList GetPointList()
        {
            ZedGraph.PointPairList pp = new ZedGraph.PointPairList();
            for (int i = 0; i < Coord.Count; i++)
                pp.Add(Coord[i], Value[i]);
            return pp;
        }
         // Grenze die Hysteresekurve nach positiven und negativen Verfahrrichtungen ab.
        public ZedGraph.PointPairList GetBranch(bool positiveBranch)
        {
            ZedGraph.PointPairList pp = new ZedGraph.PointPairList();
            double x = 0.0, prevx = 0.0, y = 0.0;
          
       
            for (int i = 0; i < Coord.Count; i++)
            {
               x = Coord[i];
               y = Value[i];

               bool hasPositiveSlope = false;

               // Direction comes from the step to the previous position, and the first point is
               // compared with 0.0. Example: positions 0,1,2,1,0 give the positive branch 1,2 and
               // the negative branch 0,1,0. A point with no change in position counts as negative.
               if (x - prevx > 0.0)
                   hasPositiveSlope = true;


               if (hasPositiveSlope == positiveBranch )
               {
                   pp.Add(x, y);
               }

               prevx = x;
            }
            return pp;
        }

        // lösche Liste der Hysteresedaten
        public void Clear()
        {
            Coord.Clear();
            Value.Clear();
        }
    }
}
