/*
 * Implements ICalMerge by passing each call straight to static CalMergeWRP members and returning
 * their integer codes. Instances hold no fields of their own, so all instances share whatever
 * CalMergeWRP keeps between calls.
 */
using Vallerix.Cmm.Driver.Interface.v400;

namespace Vallerix.LaserScanner.Client
{
    public class CalMerge : ICalMerge
    {
        /// <summary>
        /// Public, static and writable, so a change here is seen by every user of the class.
        /// </summary>
        public static int NUM_ITERATIONS = 250;
        public static int MaxNumLines = 512;
        public static int MaxNumPoints = 2048;

       public void ClearInputData()
        {
          CalMergeWRP.ClearInputData();
        }

       public int ImportDataSet(string r2DFilename, string rCMMFilename, bool bContinuousHead, double dExposureTime)
        {
            return CalMergeWRP.ImportDataSet(r2DFilename, rCMMFilename, bContinuousHead, dExposureTime); ;
        }

        public int SetDataSet(tLineScanPoint[] rLaserPoints, CMMFrameWRP[] rCmmPoints)
        {
          return CalMergeWRP.SetDataSet(rLaserPoints, rCmmPoints);
        }

        public int ImportMatrix(string rMatFilename)
        {
           return CalMergeWRP.ImportMatrix(rMatFilename);
        }

        public int ExportMatrix(string rMatFilename)
        {
           return CalMergeWRP.ExportMatrix(rMatFilename);
        }

        /// <summary>
        /// The matrix comes back through the ref argument, and the method always returns 0.
        /// </summary>
        public int GetMatrix(ref double[,] dMatrix)
        {
          CalMergeWRP.GetMatrix(ref dMatrix);
          return 0;
        }

        public int SetMatrix(double[,] dMatrix)
        {
           return CalMergeWRP.SetMatrix(dMatrix);
        }

        public void CopyCalMatrixToPreAlignMatrix()
        {
          CalMergeWRP.CopyCalMatrixToPreAlignMatrix();
        }


        /// <summary>
        /// This overload takes an explicit pre-alignment matrix, and the calibration quality comes
        /// back through dQuality.
        /// </summary>
        public int DoIndexCalibration(double[,] dPreAlignMatrix, double[] dSpherePosition, double dSphereRadius, int nNumIterations, ref double dQuality)
        {
            return CalMergeWRP.DoIndexCalibration(dPreAlignMatrix, dSpherePosition, dSphereRadius, nNumIterations, ref dQuality);
        }

        /// <summary>
        /// This overload takes three angles instead of a pre-alignment matrix.
        /// </summary>
        public int DoIndexCalibration(double[] dSpherePosition, double dSphereRadius, int nNumIterations,
                                      double dAngleAlpha, double dAngleBeta, double dAngleGamma, ref double dQuality)
        {
            return CalMergeWRP.DoIndexCalibration(dSpherePosition, dSphereRadius, nNumIterations, 
                                                  dAngleAlpha, dAngleBeta, dAngleGamma, ref dQuality);
        }

        /// <summary>
        /// The quality of the continuous calibration comes back through dQuality.
        /// </summary>
        public int DoContinuousCalibration(double[] dSpherePosition, double dSphereRadius, int nNumIterations, ref double dQuality)
        {
            return CalMergeWRP.DoContinuousCalibration(dSpherePosition, dSphereRadius, nNumIterations, ref dQuality);
        }


        /// <summary>
        /// The merged points and their count both come back through the ref arguments.
        /// </summary>
        public int DoIndexMergePts(ref Cmm3dPointWRP[] cmm3dPoints, ref int size)
        {
          return CalMergeWRP.DoIndexMergePts(ref cmm3dPoints, ref size);
        }

        /// <summary>
        /// The merged result is written to aOutputFile in the requested format.
        /// </summary>
        public int DoIndexMerge(string aOutputFile, bool bTranslate, FileFormat iFileFormat, double[] dDigitizing_vector)
        {
            return CalMergeWRP.DoIndexMerge(aOutputFile, bTranslate, iFileFormat, dDigitizing_vector);
        }

        public int DoContinuousMerge(string aOutputFile, bool bTranslate, FileFormat iFileFormat, double[] dDigitizing_vector)
        {
            return CalMergeWRP.DoContinuousMerge(aOutputFile, bTranslate, iFileFormat, dDigitizing_vector);
        }

        public int ConvertTXT2PSL(string aInputFile, string aOutputFile, double[] dDigitizing_vector)
        {
            return CalMergeWRP.ConvertTXT2PSL(aInputFile, aOutputFile, dDigitizing_vector);
        }

        /// <summary>
        /// The message text for errcode comes back through errstr.
        /// </summary>
        public int ErrToString(int errcode, ref string errstr)
        {
            return CalMergeWRP.ErrToString(errcode, ref errstr);
        }
    }
}

namespace Vallerix.LaserScanner.Client
{
    /// <summary>
    /// Error codes of the laser merge library (LaserScannerWRP.dll) that the calibration server maps
    /// to its own codes; 0 is success.
    /// </summary>
    public enum Calibration_error
    {
        /// <summary>
        /// Members count up from 1, so CALIB_ERROR_PARAMLINEPOINT is 5.
        /// </summary>
        CALIB_ERROR_NODATA = 1,
        CALIB_ERROR_ONPLANE,
        CALIB_ERROR_ONLINE,
        CALIB_ERROR_PARAMCMMFRAME,
        CALIB_ERROR_PARAMLINEPOINT
    }
}
