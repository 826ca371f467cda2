/*
 * Gives managed code the calibration and merge routines of LaserScannerWRP.dll, with one public
 * static method per native entry point. The wrappers keep no state of their own. Loaded data sets
 * and the calibration and pre-align matrices stay inside the native library between calls, since
 * methods such as GetMatrix and CopyCalMatrixToPreAlignMatrix take no handle. Wrappers that return
 * an int pass the native result back unchanged and never throw on it. ErrToString asks the library
 * for the text that goes with such a code.
 */
using System;
using System.Runtime.InteropServices;
using System.Text;

namespace Vallerix.LaserScanner.Client
{
    internal class CalMergeWRP
    {
        /// <summary>
        /// Strings are marshalled as COM BSTRs. Boolean flags are marshalled as single bytes
        /// (UnmanagedType.I1), not the default four-byte Win32 BOOL.
        /// </summary>
        [DllImport("LaserScannerWRP.dll")]
        private static extern void CalMergeWRP_ClearInputData();
        [DllImport("LaserScannerWRP.dll")]
        private static extern int CalMergeWRP_ImportDataSet([MarshalAs(UnmanagedType.BStr)]String r2DFilename,
                        [MarshalAs(UnmanagedType.BStr)]String rCMMFilename, [MarshalAs(UnmanagedType.I1)]Boolean bContinuousHead, double dExposureTime);
        /// <summary>
        /// The counts travel separately because a marshalled array reaches the native side without
        /// its length.
        /// </summary>
        [DllImport("LaserScannerWRP.dll")]
        private static extern int CalMergeWRP_SetDataSet(Cmm.Driver.Interface.v400.tLineScanPoint[] rScanPoints, int numScanPoints, CMMFrameWRP[] rCMMPoints, int numCMMPoints);
        [DllImport("LaserScannerWRP.dll")]
        private static extern int CalMergeWRP_ImportMatrix([MarshalAs(UnmanagedType.BStr)]String rMatFilename);
        [DllImport("LaserScannerWRP.dll")]
        private static extern int CalMergeWRP_ExportMatrix([MarshalAs(UnmanagedType.BStr)]String rMatFilename);
        /// <summary>
        /// [In, Out] copies what the native call writes back into the caller's array once the call
        /// returns.
        /// </summary>
        [DllImport("LaserScannerWRP.dll")]
        private static extern void CalMergeWRP_GetMatrix([In, Out] double[,] dMatrix);
        [DllImport("LaserScannerWRP.dll")]
        private static extern int CalMergeWRP_SetMatrix(double[,] dMatrix);
        [DllImport("LaserScannerWRP.dll")]
        private static extern void CalMergeWRP_CopyCalMatrixToPreAlignMatrix();
        [DllImport("LaserScannerWRP.dll")]
        private static extern int CalMergeWRP_DoIndexCalibration(double[,] dPreAlignMatrix, double[] dSpherePosition,
                                double dSphereRadius, int nNumIterations, ref double dQuality);
        /// <summary>
        /// EntryPoint binds this declaration to the native export of that exact name. The
        /// three-angle DoIndexCalibration overload reaches it.
        /// </summary>
        [DllImport("LaserScannerWRP.dll", EntryPoint = "CalMergeWRP_DoIndexCalibrationOld")]
        private static extern int CalMergeWRP_DoIndexCalibrationOld(double[] dSpherePosition, double dSphereRadius, int nNumIterations,
                                           double dAngleAlpha, double dAngleBeta, double dAngleGamma, ref double dQuality);
        [DllImport("LaserScannerWRP.dll")]
        private static extern int CalMergeWRP_DoContinuousCalibration(double[] dSpherePosition, double dSphereRadius,
                                int nNumIterations, ref double dQuality);
        /// <summary>
        /// The array is marshalled [In, Out] so that filled elements come back. size is passed by
        /// reference and the native call may change it.
        /// </summary>
        [DllImport("LaserScannerWRP.dll")]
        private static extern int CalMergeWRP_DoIndexMergePts([In, Out] Cmm3dPointWRP[] cmm3dPoints, ref int size);
        [DllImport("LaserScannerWRP.dll")]
        private static extern int CalMergeWRP_DoIndexMerge([MarshalAs(UnmanagedType.BStr)]String aOutputFile, [MarshalAs(UnmanagedType.I1)]Boolean bTranslate, FileFormat iFileFormat, double[] dDigitizing_vector);
        [DllImport("LaserScannerWRP.dll")]
        private static extern int CalMergeWRP_DoContinuousMerge([MarshalAs(UnmanagedType.BStr)]String aOutputFile, [MarshalAs(UnmanagedType.I1)]Boolean bTranslate, FileFormat iFileFormat, double[] dDigitizing_vector);
        [DllImport("LaserScannerWRP.dll")]
        private static extern int CalMergeWRP_ConvertTXT2PSL([MarshalAs(UnmanagedType.BStr)]String aInputFile, [MarshalAs(UnmanagedType.BStr)]String aOutputFile, double[] dDigitizing_vector);
        /// <summary>
        /// The native call writes its text into the StringBuilder buffer it is given.
        /// </summary>
        [DllImport("LaserScannerWRP.dll")]
        private static extern int CalMergeWRP_ErrToString(int errcode, StringBuilder errstr);

        public static void ClearInputData()
        {
            CalMergeWRP_ClearInputData();
        }

        public static int ImportDataSet(String r2DFilename, String rCMMFilename, Boolean bContinuousHead, double dExposureTime)
        {
            return CalMergeWRP_ImportDataSet(r2DFilename, rCMMFilename, bContinuousHead, dExposureTime);
        }

        /// <summary>
        /// The lengths are read from the arrays themselves, so a null array throws
        /// NullReferenceException before the native call.
        /// </summary>
        public static int SetDataSet(Cmm.Driver.Interface.v400.tLineScanPoint[] rScanPoints, CMMFrameWRP[] rCMMPoints)
        {
            return CalMergeWRP_SetDataSet(rScanPoints, rScanPoints.Length, rCMMPoints, rCMMPoints.Length);
        }

        public static int ImportMatrix(String rMatFilename)
        {
            return CalMergeWRP_ImportMatrix(rMatFilename);
        }

        public static int ExportMatrix(String rMatFilename)
        {
            return CalMergeWRP_ExportMatrix(rMatFilename);
        }

        /// <summary>
        /// The array is filled in place, so dMatrix must already be allocated in the shape the
        /// native side writes. The ref parameter is never reassigned here.
        /// </summary>
        public static void GetMatrix(ref double[,] dMatrix)
        {
            CalMergeWRP_GetMatrix(dMatrix);
        }

        public static int SetMatrix(double[,] dMatrix)
        {
            return CalMergeWRP_SetMatrix(dMatrix);
        }

        public static void CopyCalMatrixToPreAlignMatrix()
        {
            CalMergeWRP_CopyCalMatrixToPreAlignMatrix();
        }

        /// <summary>
        /// The fit quality comes back through dQuality, and the int return is the native result.
        /// </summary>
        public static int DoIndexCalibration(double[,] dPreAlignMatrix, double[] dSpherePosition, double dSphereRadius, int nNumIterations,
                                      ref double dQuality)
        {
            return CalMergeWRP_DoIndexCalibration(dPreAlignMatrix, dSpherePosition, dSphereRadius, nNumIterations, ref dQuality);
        }

        /// <summary>
        /// This overload takes three angles in place of a pre-align matrix and calls the
        /// DoIndexCalibrationOld export.
        /// </summary>
        public static int DoIndexCalibration(double[] dSpherePosition, double dSphereRadius, int nNumIterations,
                                      double dAngleAlpha, double dAngleBeta, double dAngleGamma, ref double dQuality)
        {
            return CalMergeWRP_DoIndexCalibrationOld(dSpherePosition, dSphereRadius, nNumIterations, dAngleAlpha, dAngleBeta, dAngleGamma, ref dQuality);
        }

        public static int DoContinuousCalibration(double[] dSpherePosition, double dSphereRadius, int nNumIterations,
                                      ref double dQuality)
        {
            return CalMergeWRP_DoContinuousCalibration(dSpherePosition, dSphereRadius, nNumIterations, ref dQuality);
        }

        /// <summary>
        /// The caller allocates cmm3dPoints. The array reference is never replaced; only its
        /// elements are written back.
        /// </summary>
        public static int DoIndexMergePts(ref Cmm3dPointWRP[] cmm3dPoints, ref int size)
        {
            return CalMergeWRP_DoIndexMergePts(cmm3dPoints, ref size);
        }

        public static int DoIndexMerge(String aOutputFile, Boolean bTranslate, FileFormat iFileFormat, double[] dDigitizing_vector)
        {
            return CalMergeWRP_DoIndexMerge(aOutputFile, bTranslate, iFileFormat, dDigitizing_vector);
        }

        public static int DoContinuousMerge(String aOutputFile, Boolean bTranslate, FileFormat iFileFormat, double[] dDigitizing_vector)
        {
            return CalMergeWRP_DoContinuousMerge(aOutputFile, bTranslate, iFileFormat, dDigitizing_vector);
        }

        public static int ConvertTXT2PSL(String aInputFile, String aOutputFile, double[] dDigitizing_vector)
        {
            return CalMergeWRP_ConvertTXT2PSL(aInputFile, aOutputFile, dDigitizing_vector);
        }

        public static int ErrToString(int errcode, ref String errstr)
        {
            int errcode2;
            // The buffer capacity is 100 characters, and the text is read from this builder only.
            StringBuilder sb = new StringBuilder(100);
            errcode2 = CalMergeWRP_ErrToString(errcode, sb);
            // errstr is set only when the result is positive. For zero or a negative result it
            // keeps the caller's value.
            if (errcode2 > 0)
            {
                errstr = sb.ToString();
            }
            return errcode2;
        }
    }
}
