/*
 * Runs a sphere calibration for a scanning sensor: QualifyComplete homes the probe, hands the
 * measuring to CalibrateDeflection, and turns the fitted sphere and coefficients into the learned
 * sphere, the calibre position, and the tool's tip radius and scanning parameters.
 * CalibrateDeflection sets scan properties, then visits each generated sphere point outside the
 * calibre's avoidance zone with a circular approach, a point scan and a retreat. It then filters
 * the scans, rotates them into an operator frame, keeps the configured deflection band and passes
 * the points to CalculateDeflection for the fit. FCalibre and CalibrationData are state shared by
 * these steps, which read them and rewrite them.
 */
using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Cmm.Server.Devices.Interface;
using Vallerix.Cmm.Server.Process;
using Vallerix.Collections;
using Vallerix.Math.Geometry;
using Vallerix.Math.Geometry.PathPlanning;
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Threading;

namespace Vallerix.Cmm.Server.Calibration
{
	/// <summary>
	/// Calibrates LSP LS2K-X1 on a sphere.
	/// </summary>
	public class TLSPX1CalibrationOnSphere : TScanningCalibrationOnSphere
	{
		#region Defaults

		/// <summary>
		/// Outer limit = <c>10um</c>.
		/// </summary>
		private const double DEFAULT_OUTER_LIMIT = 0.01;

		/// <summary>
		/// Inner limit = <c>410um</c>.
		/// </summary>
		private const double DEFAULT_INNER_LIMIT = 0.41;

		/// <summary>
		/// Stop Limit = <c>400um</c>.
		/// </summary>
		private const double DEFAULT_STOP_LIMIT = 0.4;

		/// <summary>
		/// Indicates if the sensor moved inward or outward over the calibration sphere.
		/// </summary>
		private bool MeasureInward { get; set; }

		#endregion

		/// <summary>
		/// Sets the deflection band used to extract points, 0.25 to 0.30, whose midpoint 0.275 is
		/// also the desired deflection set at the end of a run; MaxDeflectionAllowed bounds the
		/// inner and stop limits accepted from the properties.
		/// </summary>
		public TLSPX1CalibrationOnSphere(tPolynomialCoefficients matrix)
			: base(matrix)
		{
			this.MinDeflection = 0.25;
			this.MaxDeflection = 0.30;
			this.MeasureInward = true;
			this.MaxDeflectionAllowed = 0.6; // 600um
			this.NominalDeflection = 0.030; // 30um
		}


		/// <summary>
		/// Each axis has one non-zero component on its own index (i for X, j for Y, k for Z), so
		/// the rotation is diagonal; every call returns a new instance.
		/// </summary>
		public static TRotation GetDefaultMatrix()
		{
			return new TRotation()
			{
				X = new TDirection() { j = 0.0, i = 6.6e-05, k = 0.0 },
				Y = new TDirection() { j = 7.65e-05, i = 0.0, k = 0.0 },
				Z = new TDirection() { j = 0.0, i = 0.0, k = 0.00036 }
			};
		}

		/// <summary>
		/// Calibrates a machine.
		/// </summary>
		/// <param name="dataQ"> data queue. </param>
		/// <param name="ct"> cancellation token. </param>
		protected override CALIB_RETURN_CODE QualifyComplete(ref CalibrationResult result, TCalibrationTool tool, tCmcPosition currentPosition, d_GetProp o_GetProp, Func<string, string, RETURN_CODE> o_SetProp, Func<int, tCmcPosition, RETURN_CODE> o_GoTo, Func<int, tCmcPosition, tCmcPosition, tCmcPosition, RETURN_CODE> o_GoToOnCircle, Func<int, tCmcPosition, RETURN_CODE> o_PtMeas, Func<bool, RETURN_CODE> o_SetMovesBufferLocked, Func<int, tScanCurve, RETURN_CODE> o_ScanOnCurve, Func<int, tCmcPosition, RETURN_CODE> o_ScanOnPoint, Func<bool, bool, RETURN_CODE> o_EnableUser, d_Probe_GetDesiredDeflection o_Probe_GetDesiredDeflection, d_Probe_GetActualDeflection o_Probe_GetActualDeflection, Func<double, RETURN_CODE> o_Probe_SetDesiredDeflection, Func<double, RETURN_CODE> o_Probe_SetMinimumDeflectionForMeas, Func<double, RETURN_CODE> o_SetScanRetractDistance, Func<tMatrix, RETURN_CODE> o_Probe_SetCalibrationMatrix, Func<bool, RETURN_CODE> o_Probe_SetZeroDeflectionProbePointsEnabled, d_Probe_Home o_HomeProbe, d_Q1_Init o_Q1_Init, d_Q1_CalculateMatrix o_Q1_CalculateMatrix, d_Q1_GetMatrix o_Q1_GetMatrix, d_Meltazo_Optimize o_Meltazo_Optimize, ref Queue<TactileData> dataQ, CancellationToken ct)
		{
			// These three delegates are the ones this method calls directly; CalibrateDeflection
			// checks its own set and returns RET_NOT_INITIALIZED if one is missing, which becomes
			// CAL_OTHERERROR below.
			if ((o_HomeProbe == null) ||
				(o_Probe_SetZeroDeflectionProbePointsEnabled == null) ||
				(o_Probe_SetCalibrationMatrix == null))
			{
				Calibration.trace(true, "TScanningCalibrationOnSphere.CalibrateComplete", "problem in event setup!");
				return CALIB_RETURN_CODE.CAL_FAILED_INIT;
			}
			CalibrationResult Result = new CalibrationResult();
			tDeflection tDeflect = new tDeflection();
			TCalibrationOnSphereDeflectionResult DeflectResult = new TCalibrationOnSphereDeflectionResult();
			try
			{
				// Homing comes before the deflection run; CalibrateDeflection then reads the
				// actual deflection and uses it as the home deflection for the fit.
				o_HomeProbe(ref tDeflect);
				RETURN_CODE rc = CalibrateDeflection(tool, currentPosition, o_GetProp, o_SetProp, o_GoTo, o_GoToOnCircle, o_ScanOnPoint, o_Probe_GetDesiredDeflection, o_Probe_GetActualDeflection, o_Probe_SetDesiredDeflection, o_Probe_SetMinimumDeflectionForMeas, o_Q1_Init, o_Q1_CalculateMatrix, o_Q1_GetMatrix, ref dataQ, out DeflectResult, ct);
				// Only RET_CLIENT_ABORTS is reported as a user abort; any other code, including a
				// failed move or scan, becomes CAL_OTHERERROR. The finally block still runs on
				// these early returns.
				if (rc != RETURN_CODE.RET_NONE)
					return rc == RETURN_CODE.RET_CLIENT_ABORTS ? CALIB_RETURN_CODE.CAL_ABORTED_BY_USER : CALIB_RETURN_CODE.CAL_OTHERERROR;
				// The caller's result is replaced by a new object before its fields are filled, so
				// nothing passed in survives.
				result = Result;
				CalibrationData.LearnedSphere.Geometric.Sphere = DeflectResult.Sphere.GeometricResult;
				//Translating sphere.
				CalibrationData.LearnedSphere.Geometric.Sphere.Center.x = this.FCalibre.Sphere.Center.x + DeflectResult.Sphere.GeometricResult.Center.x;
				CalibrationData.LearnedSphere.Geometric.Sphere.Center.y = this.FCalibre.Sphere.Center.y + DeflectResult.Sphere.GeometricResult.Center.y;
				CalibrationData.LearnedSphere.Geometric.Sphere.Center.z = this.FCalibre.Sphere.Center.z + DeflectResult.Sphere.GeometricResult.Center.z;
				CalibrationData.LearnedSphere.SigmaValue = DeflectResult.Sphere.SigmaValue;
				CalibrationData.LearnedSphere.FormError = DeflectResult.Sphere.FormError;
				//Updating Learnedsphere.
				this.FCalibre.Sphere.Center = CalibrationData.LearnedSphere.Geometric.Sphere.Center + CalibrationData.Tool.Offset;
				result.Calibre.Position = FCalibre.Sphere.Center;
				result.Calibre.Dimension = FCalibre.Sphere.Diameter;
				result.Calibre.SigmaValue = CalibrationData.LearnedSphere.SigmaValue;
				result.Calibre.FormError = CalibrationData.LearnedSphere.FormError;
				// Tip radius is the fitted radius minus the calibre radius; e.g. a fitted radius
				// of 12.5 on a calibre radius of 10 gives 2.5.
				result.Tool.TipRadius = CalibrationData.LearnedSphere.Geometric.Sphere.Radius - FCalibre.Sphere.Radius;
				result.Tool.Scanning = DeflectResult.ScanningParameters;
			}
			finally
			{
				// Runs on success, on an early return and on an exception.
				o_Probe_SetZeroDeflectionProbePointsEnabled(false);
			}
			
			// A failed or cancelled deflection run has returned above; here a non-zero code from
			// CalculateDeflection is mapped to a failure code.
			if (DeflectResult.ErrorCode != 0)
			{

				// Codes not listed here fall through to CAL_OTHERERROR.
				switch (DeflectResult.ErrorCode)
				{
					case 0xF001:
						return CALIB_RETURN_CODE.CAL_NOT_SYMMETRICAL_SIGMA_ERROR;
					case 0xF002:
						return CALIB_RETURN_CODE.CAL_SIGMA_ERROR_TOO_BIG;
					case 0xF003:
						return CALIB_RETURN_CODE.CAL_ABORTED_BY_USER;
					case 0xF004:
						return CALIB_RETURN_CODE.CAL_POINT_MEAS_FAIL;
					case 0xF005:
						return CALIB_RETURN_CODE.CAL_NO_CALIBRE_MANUAL;
					case 0xF006:
						return CALIB_RETURN_CODE.CAL_GOTO_FAILED;
					case 0xF007:
						return CALIB_RETURN_CODE.CAL_GOTO_FAILED_ACTUAL_DEFLECTION;
					case 0xF009:
						return CALIB_RETURN_CODE.CAL_UNEXPECTED;
					default:
						return CALIB_RETURN_CODE.CAL_OTHERERROR;
				}

			}
			else
			{
				return CALIB_RETURN_CODE.CAL_SUCCESS;
			}
		}

		/// <summary>
		/// RET_NONE only means the moves and scans finished; fit failures come back in
		/// result.ErrorCode, which the caller must check. result is assigned first, so it holds an
		/// object on every return path.
		/// </summary>
		protected RETURN_CODE CalibrateDeflection(TCalibrationTool tool, tCmcPosition currentPosition, d_GetProp o_GetProp, Func<string, string, RETURN_CODE> o_SetProp, Func<int, tCmcPosition, RETURN_CODE> o_GoTo, Func<int, tCmcPosition, tCmcPosition, tCmcPosition, RETURN_CODE> o_GoToOnCircle, Func<int, tCmcPosition, RETURN_CODE> o_ScanOnPoint, d_Probe_GetDesiredDeflection o_Probe_GetDesiredDeflection, d_Probe_GetActualDeflection o_Probe_GetActualDeflection, Func<double, RETURN_CODE> o_Probe_SetDesiredDeflection, Func<double, RETURN_CODE> o_Probe_SetMinimumDeflectionForMeas, d_Q1_Init o_Q1_Init, d_Q1_CalculateMatrix o_Q1_CalculateMatrix, d_Q1_GetMatrix o_Q1_GetMatrix, ref Queue<TactileData> dataQ, out TCalibrationOnSphereDeflectionResult result, CancellationToken ct)
		{
			result = new TCalibrationOnSphereDeflectionResult();
			RETURN_CODE ret;
			TMeasuredPointList MeasuredPoints = new TMeasuredPointList();
			TMeasuredPointList ProcessedPoints = new TMeasuredPointList();
			TPickedPointArray PickedPoints = new TPickedPointArray();
			Queue<TMeasuredPointArray> MeasuredPointArrays = new Queue<TMeasuredPointArray>();

			TOffset HomeDeflection;
			double OrigionalDeflection = 0.0;
			// Pre-filled so there is a value to parse and to write back in the finally block even
			// if the getter leaves them unchanged.
			string OriginalLocalSensorVelocityMilliMetersPerSecond = "3";
			string OriginalSensorDataFrequency = "1000";
			string OriginalInnerLimit = DEFAULT_INNER_LIMIT.ToString(CultureInfo.InvariantCulture);
			string OriginalStopLimit = DEFAULT_STOP_LIMIT.ToString(CultureInfo.InvariantCulture);
			tDeflection CurrentDeflection = new tDeflection();

			if ((o_GetProp == null) || (o_SetProp == null) || (o_Probe_GetDesiredDeflection == null) ||
				(o_Probe_GetActualDeflection == null) || (o_Probe_SetDesiredDeflection == null) || (o_Probe_SetMinimumDeflectionForMeas == null))
			{
				Calibration.trace(true, "TLSPX1CalibrationOnSphere.CalibrateDeflection", "Problem in event setup!");
				return RETURN_CODE.RET_NOT_INITIALIZED;
			}

			try
			{
				o_Probe_GetDesiredDeflection(ref OrigionalDeflection);
				o_Probe_GetActualDeflection(ref CurrentDeflection);
				// The deflection read before any scanning is the home deflection passed to the
				// fit; it is also the reference AdjustOffsets uses later.
				HomeDeflection = SpaceUtils.ProbeDeflectionToOffset(CurrentDeflection);

				TLocation Center = TLocation.Empty();

				// The default (0, -1, 0) is written into the caller's tool object, so it persists
				// after this call.
				if (tool.SecondaryDirection.IsEmpty())
					tool.SecondaryDirection = new TDirection() { i = 0, j = -1, k = 0 };
				TDirection Binormal = TDirection.External(tool.PrimaryDirection, tool.SecondaryDirection);
				TDirection Normal = tool.PrimaryDirection;
				// The pole is the calibre centre shifted back by the tool offset; all point scans
				// are aimed at it.
				TLocation Pole = new TLocation((FCalibre.Sphere.Center.x - tool.Offset.x), (FCalibre.Sphere.Center.y - tool.Offset.y), (FCalibre.Sphere.Center.z - tool.Offset.z));
				TLocation Position = new TLocation(currentPosition.X, currentPosition.Y, currentPosition.Z);

				// Clearance from the sphere centre for approach locations: sphere radius plus tip
				// radius plus approach distance.
				double SecurityDistance = Calibre.Sphere.Radius + tool.TipRadius + ApproachDistance;
				o_GetProp("Tool.ScanPar.Speed.Act", ref OriginalLocalSensorVelocityMilliMetersPerSecond);
				o_GetProp("Tool.ScanPar.ProbePointsPerSecond.Act", ref OriginalSensorDataFrequency);
				double SS = Convert.ToDouble(OriginalLocalSensorVelocityMilliMetersPerSecond, CultureInfo.InvariantCulture);
				double FS = Convert.ToDouble(OriginalSensorDataFrequency, CultureInfo.InvariantCulture);
				// With 1000 points per second at 3 mm/s and the 0.25 to 0.30 band: Increment =
				// (1000 / 3) / (1000 / 0.05) = 333.3 / 20000, about 0.017. That is below 5, so
				// speed and rate are forced to 3.0 and 1000, and the finally block writes the
				// originals back.
				double Increment = (FS / SS) / (1000 / (MaxDeflection - MinDeflection));
				if (Increment < 5)
				{
					o_SetProp("Tool.ScanPar.Speed.Act", "3.0");
					o_SetProp("Tool.ScanPar.ProbePointsPerSecond.Act", "1000");
				}

				// The outer limit serves as the minimum measuring deflection and as the inward and
				// outward outer limits, and probe points are turned off on the out move.
				o_Probe_SetMinimumDeflectionForMeas(DEFAULT_OUTER_LIMIT);

				o_SetProp("Tool.ScanPar.ProbeResponseScan.ProbePointsOnOutMove", "0");
				o_SetProp("Tool.ScanPar.ProbeResponseScan.MoveOuterLimitInward", DEFAULT_OUTER_LIMIT.ToString(CultureInfo.InvariantCulture));
				o_GetProp("Tool.ScanPar.ProbeResponseScan.MoveInnerLimit", ref OriginalInnerLimit);
				o_GetProp("Tool.ScanPar.ProbeResponseScan.MoveStopLimit", ref OriginalStopLimit);
				double ipService = Convert.ToDouble(OriginalInnerLimit, CultureInfo.InvariantCulture);
				double stopService = Convert.ToDouble(OriginalStopLimit, CultureInfo.InvariantCulture);
				//If inner limit is smaller than the stop limit, then replace with defaults.
				if (ipService < stopService)
				{
					o_SetProp("Tool.ScanPar.ProbeResponseScan.MoveInnerLimit", DEFAULT_INNER_LIMIT.ToString(CultureInfo.InvariantCulture));
					o_SetProp("Tool.ScanPar.ProbeResponseScan.MoveStopLimit", DEFAULT_STOP_LIMIT.ToString(CultureInfo.InvariantCulture));
				}
				else if (ipService < MaxDeflection || ipService > MaxDeflectionAllowed || stopService < MinDeflection || stopService > MaxDeflectionAllowed)
				{
					// Also reached when the limits are ordered correctly but outside the band:
					// inner below MaxDeflection (0.30) or above MaxDeflectionAllowed (0.6), or
					// stop below MinDeflection (0.25) or above 0.6. E.g. inner 0.5 with stop 0.2
					// fails on the stop value. These limits are not written back afterward.
					o_SetProp("Tool.ScanPar.ProbeResponseScan.MoveInnerLimit", DEFAULT_INNER_LIMIT.ToString(CultureInfo.InvariantCulture));
					o_SetProp("Tool.ScanPar.ProbeResponseScan.MoveStopLimit", DEFAULT_STOP_LIMIT.ToString(CultureInfo.InvariantCulture));
				}
				o_SetProp("Tool.ScanPar.ProbeResponseScan.MoveOuterLimitOutward", DEFAULT_OUTER_LIMIT.ToString(CultureInfo.InvariantCulture));

				List<SphericalCoordinateLocation> points = SphericalCoordinatePointFactory.GenerateSpherePoints(SphericalCoordinatePointGenerationMode.Default);
				SphericalCoordinateLocation FirstPoint = points[0];

				int ScanIndex = 0;

				foreach (var point in points)
				{
					// RotatePoint writes the approach location into Center through ref and returns
					// a direction; points within the avoidance zone around the calibre's stem
					// direction are skipped.
					TDirection DummyLocation = SphericalCoordinatePointFactory.RotatePoint(ref Center,
						Calibre.Sphere.Center, tool, point.theta, point.phi, Binormal, Normal, SecurityDistance);

					//Only points outside the avoidance zone are scanned.
					if (SpaceUtils.ExtractAngle(FCalibre.SteamDirection, DummyLocation) > FCalibre.AvoidanceZone)
					{
						// Above theta 0.1 the sensor first moves on a circle about the pole from
						// its last position to the new approach location. The third argument is
						// built from TDirection.External of the pole-to-position and
						// pole-to-centre directions, so it holds direction components, not a
						// point.
						if (point.theta > 0.1)
						{
							TDirection Temp1 = new TDirection((TTern)Pole, (TTern)Position);
							TDirection Temp2 = new TDirection((TTern)Pole, (TTern)Center);
							TDirection Temp3 = TDirection.External(Temp1, Temp2);
							TLocation EndPosition = new TLocation(Temp3.i, Temp3.j, Temp3.k);
							// Cancellation is checked before every motion, so an abort stops
							// between moves with RET_CLIENT_ABORTS.
							if (ct.IsCancellationRequested)
								return RETURN_CODE.RET_CLIENT_ABORTS;

							ret = Executor.MoveOnCircle(Center, Pole, EndPosition, o_GoToOnCircle);
							if (ret != RETURN_CODE.RET_NONE)
								return ret;
						}
						if (ct.IsCancellationRequested)
							return RETURN_CODE.RET_CLIENT_ABORTS;

						// The scan aims at the pole and fills PickedPoints; the conversion applies
						// the tip radius and tags the array with the running scan number.
						ret = Executor.ScanOnPoint(Pole, o_ScanOnPoint, ref dataQ, ref PickedPoints);
						if (ret != RETURN_CODE.RET_NONE)
							return ret;

						TMeasuredPointArray DummyArray = ConvertPickedPointsToMeasuredPoints(PickedPoints, tool.TipRadius, ScanIndex);

						MeasuredPoints.Add(DummyArray.ToArray());
						ret = Executor.Move(Center, o_GoTo);
						if (ret != RETURN_CODE.RET_NONE)
							return ret;

						// Position records where the sensor last retreated to, which is where the
						// next circular move starts.
						Position = Center;
						MeasuredPointArrays.Enqueue(DummyArray);
						ScanIndex++;
					}
				}

				// After the loop the sensor returns on a circle from the last approach location to
				// the one RotatePoint gives for theta 0, phi 0.
				TLocation CurrentCenter = Center;
				TDirection CurrentPosition = SphericalCoordinatePointFactory.RotatePoint(ref Center, Calibre.Sphere.Center, tool, 0, 0, Binormal, Normal, SecurityDistance);

				TDirection Temp5 = new TDirection((TTern)Pole, (TTern)CurrentCenter);
				TDirection Temp6 = new TDirection((TTern)Pole, (TTern)Center);
				TDirection Temp7 = TDirection.External(Temp5, Temp6);
				TLocation EndPosition1 = new TLocation(Temp7.i, Temp7.j, Temp7.k);

				if (ct.IsCancellationRequested)
					return RETURN_CODE.RET_CLIENT_ABORTS;

				ret = Executor.MoveOnCircle(Center, Pole, EndPosition1, o_GoToOnCircle);
				if (ret != RETURN_CODE.RET_NONE)
					return ret;

				Queue<TMeasuredPointArray> CheckedMeasuredPointArrays = new Queue<TMeasuredPointArray>();

				// Arrays for which AdjustOffsets returns false are dropped, so fewer scans than
				// visited points may reach the fit.
				while (MeasuredPointArrays.Count > 0)
				{
					TMeasuredPointArray DummyMeasuredPointArray = MeasuredPointArrays.Dequeue();

					bool CorrectedOffsets = ScanProbeResponseAnalyzer.AdjustOffsets(ref DummyMeasuredPointArray, CurrentDeflection, Pole);

					if (CorrectedOffsets)
					{
						CheckedMeasuredPointArrays.Enqueue(DummyMeasuredPointArray);
					}
				}

				// Rotating final measured points to operator reference frame
				TRotation DummyMatrix = TRotation.Empty();
				TDirection X = tool.PrimaryDirection;
				TDirection Y = tool.SecondaryDirection;
				TDirection Z = TDirection.External(tool.PrimaryDirection, tool.SecondaryDirection);

				TDirection X_Operator = new TDirection(0, 0, -1);
				TDirection Y_Operator = new TDirection(0, -1, 0);
				TDirection Z_Operator = TDirection.External(X_Operator, Y_Operator);

				// DummyMatrix combines the fixed operator axes (0, 0, -1), (0, -1, 0) and their
				// TDirection.External with the tool's axes; its inverse is later applied to the
				// fitted coefficients.
				TRotation OperatorInCmcRotation = new TRotation(X_Operator, Y_Operator, Z_Operator).Transpose();
				TRotation CmcInSensorRotation = new TRotation(X, Y, Z).Transpose().Invert();

				DummyMatrix = TRotation.Product(OperatorInCmcRotation, CmcInSensorRotation);

				int DummyCount = CheckedMeasuredPointArrays.Count;

				// Each array is dequeued, rotated point by point and re-enqueued, exactly
				// DummyCount times, so queue order is unchanged.
				for (int Index = 0; Index < DummyCount; Index++)
				{
					TMeasuredPointArray DummyArray = CheckedMeasuredPointArrays.Dequeue();

					for (int SubIndex = 0; SubIndex < DummyArray.Count; SubIndex++)
					{
						TMeasuredPoint DummyPoint = DummyArray[SubIndex];
						DummyPoint.Location = DummyMatrix.Rotate(DummyPoint.Location);
						DummyArray[SubIndex] = DummyPoint;
					}

					CheckedMeasuredPointArrays.Enqueue(DummyArray);
				}

				if (CheckedMeasuredPointArrays.Count != DummyCount)
					throw new InvalidOperationException();

				while (CheckedMeasuredPointArrays.Count > 0)
				{
					TMeasuredPointArray CheckedMeasuredPointArray = CheckedMeasuredPointArrays.Dequeue();
					TMeasuredPointArray FinalMeasuredPointArray = new TMeasuredPointArray();

					// Keeps only points within MinDeflection to MaxDeflection, with MeasureInward
					// choosing the movement direction. A failure throws InvalidOperationException,
					// which neither this method nor QualifyComplete catches, though both finally
					// blocks run.
					if (!ScanProbeResponseAnalyzer.ExtractDeflectionRange(CheckedMeasuredPointArray, DefaultMatrix, MinDeflection,
						 MaxDeflection, MeasureInward, ref FinalMeasuredPointArray))
						throw new InvalidOperationException();

					ProcessedPoints.AddRange(FinalMeasuredPointArray);
				}

				TScanningTipCalibrationResult DummyResult = new TScanningTipCalibrationResult();
				// On a non-zero code the scanning parameters, sphere and points keep their
				// defaults, yet RET_NONE is still returned below.
				result.ErrorCode = CalculateDeflection(1, HomeDeflection, ProcessedPoints, out DummyResult, o_Q1_Init, o_Q1_CalculateMatrix, o_Q1_GetMatrix);
				if (result.ErrorCode == 0)
				{
					result.ScanningParameters.PolynomialCoefficients = TScanningCalibrationOnSphere.ConvertPolynomialToCoefficients(DummyResult.PolynomialCoefficients);
					// Machine coefficients are the negated polynomial coefficients rotated by the
					// inverse of DummyMatrix.
					result.ScanningParameters.MachineCoefficients = TScanningCalibrationOnSphere.RotateMatrix(
						TScanningCalibrationOnSphere.Negate(result.ScanningParameters.PolynomialCoefficients), DummyMatrix.Invert());
					result.ScanningParameters.HomeDeflection = HomeDeflection;
					result.Sphere = DummyResult.Sphere;
					result.Points = ProcessedPoints.ToArray();
				}

				return RETURN_CODE.RET_NONE;
			}
			finally
			{
				MeasuredPoints.Clear();
				// Sets the band midpoint, 0.5 * (0.30 + 0.25) = 0.275, not the desired deflection
				// read at the start.
				o_Probe_SetDesiredDeflection(0.5 * (MaxDeflection + MinDeflection));
				o_SetProp("Tool.ScanPar.Speed.Act", OriginalLocalSensorVelocityMilliMetersPerSecond);
				o_SetProp("Tool.ScanPar.ProbePointsPerSecond.Act", OriginalSensorDataFrequency);
			}
		}

		/// <summary>
		/// Builds a TDordavikScanningTipCalibration on the Q1 delegates and runs it. The sphere and
		/// tool come from CalibrationData as they stand at call time, and QualifyComplete
		/// overwrites the learned sphere only afterward. Callers treat 0 as success, and result is
		/// always assigned.
		/// </summary>
		protected int CalculateDeflection(int order, TOffset homeDeflection, TMeasuredPointList spherePoints, out TScanningTipCalibrationResult result, d_Q1_Init o_Q1_Init, d_Q1_CalculateMatrix o_Q1_CalculateMatrix, d_Q1_GetMatrix o_Q1_GetMatrix)
		{
			TDordavikScanningTipCalibration TipCalibration = new TDordavikScanningTipCalibration(o_Q1_Init,
				o_Q1_CalculateMatrix, o_Q1_GetMatrix);

			TipCalibration.HomeDeflection = homeDeflection;
			TipCalibration.Sphere = CalibrationData.LearnedSphere.Geometric.Sphere;
			TipCalibration.Tool = CalibrationData.Tool;
			TipCalibration.Points = spherePoints.ToArray();

			result = new TScanningTipCalibrationResult();

			int errorcode = TipCalibration.Execute(ref result);
			TipCalibration = null;
			return errorcode;
		}
	}
}
