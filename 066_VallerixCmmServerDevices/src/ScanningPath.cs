/*
 * Holds the geometry of one scanning path and turns a one-indexed list of surface points with
 * normals into the matching path for the probe ball center. curvePath offsets each point against
 * its normal by the probe deflection and records the start and end points and normals.
 * compCurveApproach and compCurveRetract read those recorded values, so setProbeDeflection and
 * curvePath must run before them. The other members store and return values set elsewhere.
 */
using System;
using System.Collections.Generic;
using Vallerix.Cmm.Server.Devices.Interface;
using Vallerix.Cmm.Driver.Interface;
using Vallerix.Cmm.Server.Calibration;

namespace Vallerix.Cmm.Server.Devices
{
	/// <summary>
	/// Describe a 3D path. A path can be a line or a curve 
	/// and scanning is possible with arbitrary surface orientation.
	/// </summary>
	class ScanningPath
	{
		/// <summary>
		/// Multiplying degrees by this gives radians, e.g. 90 * DegToRad = PI/2.
		/// </summary>
		private const double DegToRad = System.Math.PI / 180.0;
		private tCmcPosition m_CenterPoint;
		private tCmcPosition m_StartPoint;
		private tCmcPosition m_NormalVector;
		
		private double m_ScanAngle;
		private double m_SurfaceAngle;
		private double m_StepAngle;
		private double m_Distance;
		/// <summary>
		/// Distance curvePath moves each surface point back along its normal; set it before calling
		/// curvePath.
		/// </summary>
		private double m_ProbeDeflection;

		private tCmcPosition m_ApproachDir;
		private tCmcPosition m_RetractDir;
		private tCmcPosition m_ScanDir;

		private double m_EndSphereRad;
		private tCmcPosition m_EndPlane;
		private double m_BlendFactor;

		private double m_StepDist;
		private tCmcPosition m_SP_I;
		private tCmcPosition m_SP_II;
		private tCmcPosition m_retractPNT;
		private tCmcPosition m_EulerAngle;
		private tCmcPosition m_EndPlaneDirection;
		private double m_EndPlaneBreaks;
		private tCmcPosition m_EndPoint;
		private tCmcPosition m_DirVector;
		private double m_LineLength;
		/// <summary>
		/// Filled by curvePath and read by compCurveApproach and compCurveRetract.
		/// </summary>
		private tCmcPosition m_DeflectedStartPoint;
		private tCmcPosition m_DeflectedEndPoint;

		/// <summary>
		/// Normals of the first and last used curve points, copied by curvePath.
		/// </summary>
		private tCmcPosition m_StartNormal;
		private tCmcPosition m_EndNormal;

		public tCmcPosition getStartPoint()
		{
			return m_StartPoint;
		}

		public tCmcPosition getEndPoint()
		{
			return m_EndPoint;
		}

		public void setProbeDeflection(double defl)
		{
			m_ProbeDeflection = defl;
		}

		public double getProbeDeflection()
		{
			return m_ProbeDeflection;
		}

		public tCmcPosition getDeflectedStartPoint()
		{
			return m_DeflectedStartPoint;
		}

		public tCmcPosition getDeflectedEndPoint()
		{
			return m_DeflectedEndPoint;
		}

		// Compute the ball center path of the curve
		public void curvePath(ref List<SCAN_CURVE_POINTS> curvePoints, ref List<tCmcPosition> path)
		{
			// Clearing first keeps repeated calls from appending to an older path.
			path.Clear();
			path.Add(new tCmcPosition()); // The path is one-indexed, so add an empty first element.
			// Element 0 of curvePoints is skipped, so at least two elements are needed or indexing
			// throws.
			m_StartPoint = curvePoints[1].point;
			m_EndPoint = curvePoints[curvePoints.Count-1].point;
			m_StartNormal = curvePoints[1].normal;
			m_EndNormal = curvePoints[curvePoints.Count-1].normal;
			// Path ends with as many elements as curvePoints, so path[s] matches curvePoints[s];
			// e.g. point (10,0,0), normal (1,0,0), deflection 2 gives (8,0,0).
			for (int s = 1 ; s < curvePoints.Count ; s++)
			{
				// Take senser point and subtract probe deflected radius
				path.Add( new tCmcPosition()
					{
						X = curvePoints[s].point.X - (m_ProbeDeflection * curvePoints[s].normal.X),
						Y = curvePoints[s].point.Y - (m_ProbeDeflection * curvePoints[s].normal.Y),
						Z = curvePoints[s].point.Z - (m_ProbeDeflection * curvePoints[s].normal.Z),
					});

			}

			m_DeflectedStartPoint = path[1];
			// Since both lists have the same length, this is the deflected last curve point.
			m_DeflectedEndPoint = path[curvePoints.Count-1];
		}

		// compute the curve approach point (in senser coordinates)
		public tCmcPosition compCurveApproach(double apprDist)
		{
			// Steps apprDist along the start normal from the deflected start, e.g. (8,0,0) with
			// normal (1,0,0) and distance 5 gives (13,0,0); a negative distance moves the other
			// way.
			return new tCmcPosition()
					{
						X = m_DeflectedStartPoint.X + (apprDist * m_StartNormal.X),
						Y = m_DeflectedStartPoint.Y + (apprDist * m_StartNormal.Y),
						Z = m_DeflectedStartPoint.Z + (apprDist * m_StartNormal.Z),
					};
		}

		// compute the curve retract point (in senser coordinates)
		public tCmcPosition compCurveRetract(double retractDist)
		{
			// Same offset as the approach point, applied at the deflected end point along the end
			// normal.
			return new tCmcPosition()
					{
						X = m_DeflectedEndPoint.X + (retractDist * m_EndNormal.X),
						Y = m_DeflectedEndPoint.Y + (retractDist * m_EndNormal.Y),
						Z = m_DeflectedEndPoint.Z + (retractDist * m_EndNormal.Z),
					};
		}

		public tCmcPosition getSP_I()
		{
			return m_SP_I;
		}

		public tCmcPosition getSP_II()
		{
			return m_SP_II;
		}

		public void setScanBlendFactor(double blendFactorVal)
		{
			m_BlendFactor = blendFactorVal;
		}

		public double getScanBlendFactor()
		{
			return m_BlendFactor;
		}

		public tCmcPosition getEulerAngle()
		{
			return m_EulerAngle;
		}

		public tCmcPosition getEndPlaneDirection()
		{
			return m_EndPlaneDirection;
		}

		/// <summary>
		/// Stored as given, with no range check.
		/// </summary>
		public void setEndPlaneBreaks(double nBreak)
		{
			m_EndPlaneBreaks = nBreak;
		}

		public double getEndPlaneBreaks()
		{
			return m_EndPlaneBreaks;
		}
	}
}
