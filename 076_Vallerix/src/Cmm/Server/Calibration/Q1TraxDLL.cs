/*
 * Thin P/Invoke wrapper over a native library using the cdecl convention: Init passes a license
 * path, CalculateMatrix passes probed points, and GetMatrix requests the deflection matrix, each
 * traced before the native call.
 */
using System;
using System.Runtime.InteropServices;
using Vallerix.Math.Geometry;
using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Diagnostics;
using Vallerix.Cmm.Server.Calibration;
using Vallerix.Cmm.Server;

namespace Vallerix.Cmm.Server.Calibration
{
    public class Q1TraxDLL : IQ1TraxDLL
    {
        [DllImport("Q1TraxDLL.dll", CallingConvention = CallingConvention.Cdecl)]
        private static extern int InitFlexLicense(string licpath);
        [DllImport("Q1TraxDLL.dll", CallingConvention = CallingConvention.Cdecl)]
        private static extern int CalculateDeflectionMatrix(Q1TraxProbedPoint[] mps, uint len);

        [DllImport("Q1TraxDLL.dll", CallingConvention = CallingConvention.Cdecl)]
        private static extern IntPtr GetDeflectionMatrix(double[] p);

        public int Init(string licpath)
        {
            int errCode = 0;
            Calibration.trace(true, "DordavikTraxWRP.Init", "PATH=" + licpath);
            errCode = InitFlexLicense(licpath);
            return errCode;

        }

        /// <summary>
        /// The native return code is passed back unchanged. The trace logs mps.Length while len is
        /// passed on separately, and a null mps throws in the trace before the native call is made.
        /// </summary>
        public int CalculateMatrix(Q1TraxProbedPoint[] mps, uint len)
        {
            int errCode = 0;
            Calibration.trace(true, "DordavikTraxWRP.CalculateDeflectionMatrix", "PTS_COUNT=" + mps.Length);
            errCode = CalculateDeflectionMatrix(mps, len);
            return errCode;
        }

        /// <summary>
        /// The pointer returned by the native function is discarded and 0 is always returned. p is
        /// marshalled as a blittable double array, so values the native code writes into it reach
        /// the caller.
        /// </summary>
        public int GetMatrix(ref double[] p)
        {

            Calibration.trace(true, "DordavikTraxWRP.GetDeflectionMatrix", "()");
            GetDeflectionMatrix(p);

            return 0;
        }

    }
}
