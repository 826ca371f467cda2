/*
 * Defines the callback signatures and packed data structures that pass probe, position,
 * calibration and scan data across the device interface. Each delegate returns a tResponse and
 * hands its data back through ref parameters, which the callee can overwrite. Most structs use
 * sequential layout with Pack = 1, so fields sit back to back with no padding. Those marked
 * ComVisible with a fixed Guid are exposed to COM. tScanData and tScanCurvePoint carry no layout
 * attributes and hold managed data.
 */
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using Vallerix.Cmm.Driver.Interface.v400;

namespace Vallerix.Cmm.Server.Devices.Interface
{
	#region Public Callback Definitions

	/// <summary>
	/// The caller must pass an assignable string for response; the callee writes its reply there
	/// and reports success or failure through the returned tResponse.
	/// </summary>
	public delegate tResponse d_Cmc_Controller_Send(string command, ref string response);
	public delegate tResponse d_Cmc_EnumAllProp(string name, ref tProperty[] props);
	public delegate tResponse d_Cmc_EnumProp(string name, ref tProperty[] props);
	public delegate tResponse d_Cmc_GetProbePoints(ref tProbePoint[] pts, ref int count);
	public delegate tResponse d_Cmc_GetProp(string name, ref string value);
	public delegate tResponse d_Cmc_GetStatus(ref tCmcStatus status);
	public delegate tResponse d_Cmc_GetXtdStatus(ref tCmcStatus status, ref tCmcXtdStatus statusxtd);
	/// <summary>
	/// maxNumLines and MaxNumPoints are passed by value, so changes the callee makes to them never
	/// reach the caller. numLines, numPoints, fifoCount and the pps array are ref and can be
	/// written back.
	/// </summary>
	public delegate tResponse d_Cmc_OpticalGetProbePoints(ref tLineScanPoint[] pps, int maxNumLines, ref int numLines, int MaxNumPoints, ref int numPoints, ref int fifoCount);
	public delegate tResponse d_Cmc_OpticalGetStatus(ref tLineScanStatus status);
	public delegate tResponse d_Cmc_ProbeHead_Send(string command, ref string response);
	public delegate tResponse d_Cmc_Probe_GetActualDeflection(ref tDeflection deflection);
	public delegate tResponse d_Cmc_Probe_GetCalibrationMatrix(ref tMatrix matrix);
	public delegate tResponse d_Cmc_Probe_GetDesiredDeflection(ref double deflection);
	public delegate tResponse d_Cmc_Probe_GetMaximumDeflection(ref tDeflection deflection);
	public delegate tResponse d_Cmc_Probe_GetZeroDeflectionOffset(ref tDeflection offset);
	/// <summary>
	/// Both the array and count are ref, so the callee may replace the array and change count.
	/// Callers should re-read both after the call.
	/// </summary>
	public delegate tResponse d_Cmc_SetMoves(ref tMovePoint[] pts, ref int count);

	/// <summary>
	/// With Pack = 1 the six doubles occupy exactly 48 bytes (6 × 8), in the declared order.
	/// </summary>
	[StructLayout(LayoutKind.Sequential, Pack = 1), ComVisible(true), Guid("2783D941-912C-416B-AF07-87AD6828968B")]
	public struct tCmcPosition
	{
		public double X; //[mm]
		public double Y; //[mm]
		public double Z; //[mm]
		public double R; //[mm]
		public double X2; //[mm]
		public double Y2; //[mm]
	}
    /// <summary>
    /// scanData is a reference, so copying this struct copies only the reference and both copies
    /// share one list.
    /// </summary>
    public struct tScanData
    {
        public SCAN_MODE scanType;
        public int scanPoints;
        public System.Collections.Generic.List<tProbePoint> scanData;
    }

    public struct tScanCurvePoint
    {
        public int tag;
        /// <summary>
        /// Each tag is followed by four positions of 48 bytes each.
        /// </summary>
        public tCmcPosition point, normal, primaryToolDir, secondToolDir;
    }

	[StructLayout(LayoutKind.Sequential, Pack = 1), ComVisible(true), Guid("8D224DFC-2F58-4FA9-8D4C-6EDEB44E4BC7")]
	public struct tAlignment
	{
		public double A;
		public double B;
		public double C;
	}

	[StructLayout(LayoutKind.Sequential, Pack = 1), ComVisible(true), Guid("7818BF89-9825-4540-BD84-D894F22F2763")]
	public struct tCalibrationConfig
	{
		public int CalibID;
		public tSphere Sphere;
		/// <summary>
		/// When marshalled with default settings, a bool field becomes a 4-byte Win32 BOOL, not a
		/// single byte.
		/// </summary>
		public bool OffsetOnly;
	}

	[StructLayout(LayoutKind.Sequential, Pack = 1), ComVisible(true), Guid("67406699-E160-4251-8162-6DB9DF02C5A3")]
	public struct tCalibrationResult
	{
		public int CalibID;
		public double TipRadius;
		public tVector ToolOffset;
		public tVector SphereCenter;
		public double SigmaValue;
		public double FormError;
		public tVector HomeDeflection;
		public tPolynomialCoefficients PolynomialCoefficients;
		public tPolynomialCoefficients MachineCoefficients;
	}

	[StructLayout(LayoutKind.Sequential, Pack = 1), ComVisible(true), Guid("0B012498-809F-48A4-B79F-25DA21EA4857")]
	public struct tProbeMount
	{
		public tVector PrimaryDirection;
		public tVector SecondaryDirection;
	}

	[StructLayout(LayoutKind.Sequential, Pack = 1), ComVisible(true), Guid("BB46F0FC-1A0C-4310-9F6B-ED764A5C5FBF")]
	public struct tSphere
	{
		public double Diameter;
		public tVector Center;
		public tVector StemDirection;
		public float Bounding;
		public int Strategy;
		public float AvoidanceZone;
		public bool IsSphereCenterDefined;
	}

	[StructLayout(LayoutKind.Sequential, Pack = 1), ComVisible(true), Guid("516C67B1-B903-40DA-818E-851C71DCC317")]
	public struct tTool
	{
		public CMM_PROBE_TYPE ModuleType;
		public tVector PrimaryDirection;
		public tVector SecondaryDirection;
		public tVector TertiaryDirection;
		public tVector Offset;
		public tVector HomeOffset;
		public double TipRadius;
		public tPolynomialCoefficients MachineMatrix;
		public tPolynomialCoefficients CompensationMatrix;
	}

	#endregion



}
