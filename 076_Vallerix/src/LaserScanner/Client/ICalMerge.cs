/*
 * Contract for calibrating a laser scanner against CMM data and merging scans into 3D points.
 * Input data is loaded from files or arrays. A calibration matrix is then imported, set, or
 * computed by index or continuous calibration against a sphere, and used to merge points. Most
 * methods return an int code that ErrToString turns into text.
 */
using Vallerix.Cmm.Driver.Interface.v400;

namespace Vallerix.LaserScanner.Client
{
    public enum FileFormat
    {
        FORMAT_ASCII,			// Text format with spaces as separator
        FORMAT_PSL			// *.psl-point store  (test)
    }

    public interface ICalMerge
    {
        void ClearInputData();
        int ImportDataSet(string r2DFilename, string rCMMFilename, bool bContinuousHead, double dExposureTime);
        int SetDataSet(tLineScanPoint[] rLaserPoints, CMMFrameWRP[] rCmmPoints);
        int ImportMatrix(string rMatFilename);
        int ExportMatrix(string rMatFilename);
        int GetMatrix(ref double[,] dMatrix);
        int SetMatrix(double[,] dMatrix);		
        void CopyCalMatrixToPreAlignMatrix();
        int DoIndexCalibration(double[,] dPreAlignMatrix, double[] dSpherePosition, double dSphereRadius, int nNumIterations, ref double dQuality);
        int DoIndexCalibration(double[] dSpherePosition, double dSphereRadius, int nNumIterations, double dAngleAlpha, double dAngleBeta, double dAngleGamma, ref double dQuality);
        int DoContinuousCalibration(double[] dSpherePosition, double dSphereRadius, int nNumIterations, ref double dQuality);

        /// <summary>
        /// size is passed by ref next to the array, so the call may set both.
        /// </summary>
        int DoIndexMergePts(ref Cmm3dPointWRP[] cmm3dPoints, ref int size);
        
        int DoIndexMerge(string aOutputFile, bool bTranslate, FileFormat iFileFormat, double[] dDigitizing_vector);

        int ErrToString(int errcode, ref string errstr);
    	
    }
}
