/*
 * Holds delegates for an external library that merges line-scan and CMM frames, and a struct
 * bundling one merge request.
 */
using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.LaserScanner.Client;
using Vallerix.Cmm.Server.Devices.Interface;

namespace Vallerix.Cmm.Server.Calibration
{
    public delegate int d_CalMerge_SetData(tLineScanPoint[] lsp, CMMFrameWRP[] pp);
    public delegate int d_CalMerge_SetMatrix(double[,] matrix);
    public delegate int d_CalMerge_GetMatrix(ref double[,] matrix);
    public delegate int d_CalMerge_DoIndexCalibration(double[,] dPreAlignMatrix, double[] dSpherePosition, double dSphereRadius, int nNumIterations, ref double dQuality);
    /// <summary>
    /// Both the points and the size come back by ref, so the handler sets the array and its count.
    /// </summary>
    public delegate int d_CalMerge_DoIndexMerge(ref Cmm3dPointWRP[] cmm3dPoints, ref int size);
    public delegate int d_CalMerge_ErrToString(int errcode, ref string errstr);

    /// <summary>
    /// Mirrors the i_Merge arguments: the tag, laser points, probe points and completion flag.
    /// </summary>
    public struct MergeData
    {
        public int tag;
        public tLineScanPoint[] laserPoints;
        public tProbePoint[] cmmPoints;
        public bool measComplete;
    }
}
