/*
 * Fixed-layout record of 24 doubles and a trailing int. It is sequential with Pack = 1, so fields
 * follow each other with no padding when marshalled.
 */
using System;
using System.Runtime.InteropServices;

namespace Vallerix.Math.Geometry
{
    [StructLayout(LayoutKind.Sequential, Pack = 1)]	
    internal struct GelElement 
    {		
        public double x;		
        public double y;		
        public double z;		
        public double s1;		
        public double s2;		
        public double s3;		
        public double csx;
        public double csy;
        public double csz;
        public double pos;
        public double f;		
        public double sigma;		
        public double dir1x;		
        public double dir1y;		
        public double dir1z;
        public double dir2x;		
        public double dir2y;		
        public double dir2z;
        public double pt1x;
        public double pt1y;		
        public double pt1z;
        public double pt2x;		
        public double pt2y;		
        public double pt2z;		
        /// <summary>
        /// typ is the only int; with Pack = 1 it sits directly after the 24 doubles, at byte offset
        /// 192 (24 × 8).
        /// </summary>
        public int typ;
    }		
}
