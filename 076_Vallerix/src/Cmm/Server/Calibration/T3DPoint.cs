/*
 * Lays out x, y, z and dev as four packed doubles, 32 bytes.
 */
using System.Runtime.InteropServices;

namespace Vallerix.Cmm.Server.Calibration
{
    [StructLayout(LayoutKind.Sequential, Pack = 1, CharSet = CharSet.Ansi)]
    internal struct T3DPoint
    {
        public double x, y, z, dev;
    }
}
