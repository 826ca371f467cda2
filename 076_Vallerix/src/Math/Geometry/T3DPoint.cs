/*
 * Packed sequential record of x, y, z and dev: 32 bytes, no padding.
 */
using System;
using System.Runtime.InteropServices;

namespace Vallerix.Math.Geometry
{
    [StructLayout(LayoutKind.Sequential, Pack = 1)]
    internal struct T3DPoint
    {
        public double x;
        public double y;
        public double z;
        public double dev;
    }
}
