/*
 * Defines a marshaled layout that stays in declaration order with no padding because it is
 * sequential with Pack 1: 24 doubles (192 bytes) followed by one int, for 196 bytes in all.
 */
using System.Runtime.InteropServices;

namespace Vallerix.Cmm.Server.Calibration
{
    [StructLayout(LayoutKind.Sequential, Pack = 1, CharSet = CharSet.Ansi)]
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
        public int typ;
    }
}
