/*
 * Declares the data and contracts passed between the CMM server, its COM clients and the probe
 * head. The COM-visible structs and the IDispatch event interface carry values across COM, while
 * IPH has no COM attribute and reports through ordinary .NET events. Most ICmcServer requests
 * return a RETURN_CODE, and ICmcServerEvents carries the status enums to the client.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using Vallerix.Cmm.Driver.Interface.v400;

namespace Vallerix.Cmm.Server.Devices.Interface
{
	/// <summary>
	/// Sequential layout with Pack = 1 puts the three doubles at offsets 0, 8 and 16, 24 bytes in
	/// all.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, Pack = 1), ComVisible(true)]
	public struct tVector
	{
		public double I;
		public double J;
		public double K;
	}

	/// <summary>
	/// 20 rows of 3 coefficients, kept row by row in one array of 60, as the tool catalogue stores them.
	/// </summary>
	[ComVisible(true)]
	public struct tPolynomialCoefficients
	{
		public const int Rows = 20;
		public const int Columns = 3;

		/// <summary>
		/// A default tPolynomialCoefficients has a null Array, and the indexer then throws
		/// NullReferenceException; Empty() supplies 60 zeros. Copying the struct copies only the
		/// array reference, so indexer writes on a copy change the original too.
		/// </summary>
		public double[] Array;

		/// <summary>
		/// Row-major: (row, column) maps to row * 3 + column, so (2, 1) is index 7. Neither
		/// argument is checked against Rows or Columns, so (0, 3) reaches index 3, the cell of (1,
		/// 0); only a flat index outside 0..59 throws.
		/// </summary>
		public double this[int row, int column]
		{
			get { return Array[row * Columns + column]; }
			set { Array[row * Columns + column] = value; }
		}

		public static tPolynomialCoefficients Empty()
		{
			return new tPolynomialCoefficients { Array = new double[Rows * Columns] };
		}

		/// <summary>
		/// True when any coefficient is set; a matrix that was never filled counts as not defined.
		/// </summary>
		public bool IsNonZero
		{
			// -0.0 compares equal to 0 and counts as unset, while NaN is not equal to 0 and counts
			// as set.
			get { return Array != null && System.Array.Exists(Array, v => v != 0); }
		}
	}

	[ComVisible(true)]
	public enum SCAN_CURVE_TOOLDIR
	{
		SCAN_CURVE_TOOLDIR_NONE = 0,
		SCAN_CURVE_TOOLDIR_PRIMARY = 1,
		SCAN_CURVE_TOOLDIR_BOTH = 2,
	}

	public struct tScanCurve
	{
		/// <summary>
		/// A default tScanCurve leaves pointPath null, so use Empty(), which supplies an empty
		/// list.
		/// </summary>
		public List<tScanCurvePoint> pointPath;
		public short curveClosed;
		public SCAN_CURVE_TOOLDIR toolDirection;

		public static tScanCurve Empty()
		{
			return new tScanCurve { pointPath = new List<tScanCurvePoint>(), toolDirection = SCAN_CURVE_TOOLDIR.SCAN_CURVE_TOOLDIR_NONE };
		}
	}

	[StructLayout(LayoutKind.Sequential, Pack = 1), ComVisible(true)]
	public struct PH_POSITION
	{
		/// <summary>
		/// CmmGetToolAlignment stores A and B in the active tool as float. CmmAlignTool rotates the
		/// head when either angle differs from the request by more than 0.01.
		/// </summary>
		public double A;
		public double B;
	}

	[ComVisible(true)]
	public struct PH_STATUS
	{
		public bool IsRotationInProgress;
	}

	/// <summary>
	/// The requests that a client of the CMM server makes; the device server and the COM server both serve them.
	/// </summary>
	[ComVisible(true)]
	public interface ICmcServer
	{
		void i_Start();
		void i_Stop();
		/// <summary>
		/// This returns bool while IPH.i_StartSession returns RETURN_CODE, so the two are checked
		/// for success differently.
		/// </summary>
		bool i_StartSession();
		RETURN_CODE i_EndSession();
		RETURN_CODE i_Home();
		RETURN_CODE i_SetMode(CMM_MODES modeID);
		RETURN_CODE i_Abort();
		RETURN_CODE i_GoTo(int tag, tCmcPosition pt);
		RETURN_CODE i_GoToOnCircle(int tag, tCmcPosition targetPosition, tCmcPosition circularCenter, tCmcPosition circularPlaneNormalVector);
		RETURN_CODE i_PtMeas(int tag, tCmcPosition pt);
		RETURN_CODE i_EnableUser(bool value, bool force);
		RETURN_CODE i_SetProp(string name, string value);
		RETURN_CODE i_GetProp(string name, ref string value);
		RETURN_CODE i_EnumProp(string name, ref tProperty[] props);
		RETURN_CODE i_EnumAllProp(string name, ref tProperty[] props);
		RETURN_CODE i_SetTool(tTool tool);
		RETURN_CODE i_AlignTool(tAlignment alignment);
		RETURN_CODE i_Calibrate(tCalibrationConfig config);
		RETURN_CODE i_Qualify(tCalibrationConfig config);
		RETURN_CODE i_Validate(tValidationConfig config);
		RETURN_CODE i_ExecuteISO10360Test(tISO10360Config config);
		RETURN_CODE i_ExecuteZRZTest(tZRZConfig config);
		RETURN_CODE i_TransformPoints(tProbePoint[] uncompensatedPoints, ref tProbePoint[] compensatedPoints);
		RETURN_CODE i_TransformDeflection(tDeflection deflection, ref tCmcPosition correction);
		RETURN_CODE i_TransformVector(tVector inDirection, tProbeMount mount, tAlignment alignment, ref tVector outDirection);
		RETURN_CODE i_TransformMatrix(CMM_PROBE_TYPE type, tPolynomialCoefficients inMatrix, tProbeMount mount, tAlignment alignment, ref tPolynomialCoefficients outMatrix);
		RETURN_CODE i_GetDefaultMatrix(CMM_PROBE_TYPE type, ref tPolynomialCoefficients defaultMatrix);
	}

	/// <summary>
	/// The events of the CMM server as a COM client sees them.
	/// </summary>
	[ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	public interface ICmcServerEvents
	{
		void o_ModeChanged(CMM_MODES mod);
		void o_ActualPosition(tCmcPosition pos);
		void o_Error(CMM_ERROR err);
		void o_HomeStatus(CMM_HOME_STATUS sts);
		void o_GoTo(int tag, EOM_STATUS sts, tCmcPosition pt);
		void o_PtMeas(int tag, MEAS_STATUS sts, tProbePoint[] pts);
		void o_Calibrated(CALIB_RETURN_CODE ret, tCalibrationResult res);
		void o_Qualified(CALIB_RETURN_CODE ret, tCalibrationResult res);
		void o_Validated(CALIB_RETURN_CODE ret, tCalibrationResult res);
		void o_AlignStatus(CMM_ALIGN_STATUS sts, PH_ERROR err);
		void o_ActualAlignment(tAlignment alg);
		void o_Aborted(CMM_ABORT_STATUS sts);
		void o_CalibStatus(CMM_CALIB_STATUS sts);
		void o_ISO10360TestStatus(ISO10360_STATUS sts);
		void o_ZRZTestStatus(ZRZ_STATUS sts);
	}

	[ComVisible(true), InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
	public interface IHandTerminalEvents
	{
		void KeyEvent(string key);
	}

	/// <summary>
	/// A probe head that turns the probe to the A and B angles of a tool.
	/// </summary>
	public interface IPH
	{
		void i_Start();
		void i_Stop();
		RETURN_CODE i_StartSession();
		RETURN_CODE i_EndSession();
		RETURN_CODE i_Abort();
		RETURN_CODE i_Reset();
		RETURN_CODE i_GetMode(ref PH_MODE phMode);
		RETURN_CODE i_GetError(ref PH_ERROR phERR);
		RETURN_CODE i_Rotate(ref PH_POSITION phRot);
		RETURN_CODE i_GetActualPosition(ref PH_POSITION phRot);
		event Action<PH_ERROR> o_PHEndRotation;
		event Action<PH_STATUS> o_PHStatus;
	}
}
