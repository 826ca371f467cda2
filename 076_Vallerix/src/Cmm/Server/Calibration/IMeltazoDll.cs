/*
 * Describes an external fitting library and delegates with the same shapes. Optimize starts from a
 * home deflection, an initial sphere radius, centre and direction, an order and the measured
 * points. It writes polynomial coefficients and a sphere into a ref result. InitTransformPoint and
 * SetNullOffset take a home offset, and TransformPoint maps three integers to three doubles. Every
 * call returns an int code.
 */
using System;
using System.Runtime.InteropServices;
using Vallerix.Math.Geometry;
using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Cmm.Server.Devices.Interface;

namespace Vallerix.Cmm.Server.Calibration
{
	/// <summary>
	/// Sequential layout keeps the fields in declaration order, which marshalling to native code
	/// relies on.
	/// </summary>
	[StructLayout(LayoutKind.Sequential)]
	public struct TScanningTipCalibrationResult  
	{
		public tPolynomialCoefficients PolynomialCoefficients;
		public TGeometricSphereResult Sphere;
	}

	/// <summary>
	/// Carries the polynomial order with the coefficients held as an untyped Array.
	/// </summary>
	public struct CALIB_MATRIX   
	{
		public int order;
		public Array calibMatrix;
	}

    public delegate int d_Meltazo_Optimize(
        TOffset homeDeflection,
        double initialSphereRadius,
        TLocation initialSphereCenter,
        TDirection initialDirection,
        byte order,
        TMeasuredPointArray points,
        ref TScanningTipCalibrationResult result);

    public delegate int d_Meltazo_InitTransformPoint(tDeflection homeOffset, CALIB_MATRIX matrix);
    /// <summary>
    /// Has the same shape as TransformPoint on the COM results interface but returns an int code.
    /// </summary>
    public delegate int d_Meltazo_TransformPoint(int p, int q, int r, out double x, out double y, out double z);
    public delegate int d_Meltazo_SetNullOffset(tDeflection homeOffset);

    public interface IMeltazoDll
	{
        int Optimize(
            TOffset homeDeflection,
            double initialSphereRadius,
            TLocation initialSphereCenter,
            TDirection initialDirection,
            byte order,
            TMeasuredPointArray points,
            ref TScanningTipCalibrationResult result);

        int InitTransformPoint(tDeflection homeOffset, CALIB_MATRIX matrix);
        int TransformPoint(int p, int q, int r, out double x, out double y, out double z);
        int SetNullOffset(tDeflection homeOffset);
	}
}
