/*
 * Runs an ISO 10360 step-gauge test for a coordinate measuring machine on a background task and
 * reports the outcome through events. i_ExecuteISO10360 checks that the required handlers are
 * attached, marks a test as running and starts a task. That task dispatches by test type to
 * ExecuteISO10360_2, which validates the config, has the user touch the gauge by hand if it has no
 * coordinate system yet, computes a touch path, asks the user to start, runs the path, evaluates
 * lengths and publishes. Probe points come in through i_CompensatedPoints into compensatedDataQ, a
 * queue shared with the measuring code under a lock on itself. i_Abort and PublishResult both
 * reset the running flag.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Reflection;
using System.Threading;
using System.Threading.Tasks;

using Vallerix.Collections;
using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Cmm.Server.Calibration;
using Vallerix.Cmm.Server.Devices.Interface;
using Vallerix.Math.Geometry;
using Vallerix.Cmm.Server.Process;
using Vallerix.Math.Statistics;

namespace Vallerix.Cmm.Server.ISO10360Test
{
	public class ISO10360Test : IISO10360Test
	{
		#region ~ VARIABLE DEFINITION ~

		/// <summary>
		/// Assembly name and version of the executing assembly, read once when the type is
		/// initialised.
		/// </summary>
		public static string source = Assembly.GetExecutingAssembly().GetName().Name;
		public static string version = Assembly.GetExecutingAssembly().GetName().Version.ToString();
		public static int baseId = 100000;

		/// <summary>
		/// Running flag: 0 means idle and any other value means a test is running.
		/// i_ExecuteISO10360 sets it to 1 and refuses to start while it is non-zero. i_Abort and
		/// PublishResult set it back to 0.
		/// </summary>
		private int m_ISOTestInProgress = 0;
		public event Action<CMM_ABORT_STATUS> o_Aborted;
		public event d_SetTool o_SetTool;

		/// <summary>
		/// Each start request enqueues its config and tool pair here, and i_Abort clears the queue.
		/// </summary>
		private Queue<Tuple<tISO10360Config, tTool>> configQ = new Queue<Tuple<tISO10360Config, tTool>>();
		/// <summary>
		/// Holds compensated probe points between the callback thread (i_CompensatedPoints) and the
		/// measuring task. Every access in this class locks on the queue instance itself. It is
		/// passed by ref into the Executor calls.
		/// </summary>
		private Queue<TactileData> compensatedDataQ = new Queue<TactileData>();
		/// <summary>
		/// A new source is created for each started test. Its token is handed to the background
		/// work, and i_Abort cancels it if one exists.
		/// </summary>
		private CancellationTokenSource cts;
		private Thread t;
		private Boolean t_stop = false;

		private Stopwatch tmrTestDataWaitTimeout;

		public event Action<ISO10360_RETURN_CODE, tISO10360Result> o_ExecutedISO10360Test;
		public event Action<ISO10360_STATUS> o_IsoTestStatus;
		/// <summary>
		/// Prompts the user. A return of 0 is treated as Cancel by every caller here, and any other
		/// value continues.
		/// </summary>
		public event Func<string, int> o_RequestUserInput;

		public event Func<Int32, tCmcPosition, RETURN_CODE> o_GoTo;
		public event Func<Int32, tCmcPosition, RETURN_CODE> o_PtMeas;
		public event Func<Boolean, RETURN_CODE> o_SetMovesBufferLocked;
		public event Func<bool, bool, RETURN_CODE> o_EnableUser;
		#endregion

		public void i_Start(){}
		public void i_Stop(){}
		/// <summary>
		/// Aborts a running test. It drops buffered probe points under the queue lock, cancels the
		/// current token so the Executor calls of the running task see cancellation, clears pending
		/// configs and resets the running flag before raising o_Aborted.
		/// </summary>
		public RETURN_CODE i_Abort()
		{
			lock (compensatedDataQ)
			{
				compensatedDataQ.Clear();
			}
			if (cts != null)
			{
				cts.Cancel();
			}
			if (configQ.Count > 0)
			{
				configQ.Clear();
			}
			m_ISOTestInProgress = 0;
			o_Aborted(0);
			return RETURN_CODE.Okay;
		}

		/// <summary>
		/// Returns Okay as soon as the background task is started, not when the test ends. The real
		/// outcome arrives later through o_ExecutedISO10360Test via PublishResult. A second call
		/// while a test runs returns Isotest_Cannot_Execute.
		/// </summary>
		public ISO10360_RETURN_CODE i_ExecuteISO10360(tISO10360Config config, tTool tool, tCmcPosition currpos)
		{
			if (m_ISOTestInProgress > 0)
			{
				return ISO10360_RETURN_CODE.Isotest_Cannot_Execute;
			}

			m_ISOTestInProgress = 1;
			configQ.Enqueue(new Tuple<tISO10360Config, tTool>(config,tool));
			// The task calls these handlers directly, so each must be attached before the run
			// starts.
			if (o_IsoTestStatus == null || o_GoTo == null || o_PtMeas == null ||
				o_SetMovesBufferLocked == null || o_EnableUser == null)
			{
				trace(true, "CalibrationServer.CmmCalibrate", "problem in event setup!");
				return ISO10360_RETURN_CODE.Register_Isotest_Events;
			}

			cts = new CancellationTokenSource();
			try
			{ 
				o_IsoTestStatus(ISO10360_STATUS.Started);
				// Any exception thrown during the run is caught inside the task and published as
				// Isotest_UnexpectedError with an empty result. This still resets the running flag
				// and notifies listeners. Exceptions inside the task never reach the catch blocks
				// below; those only cover raising Started and starting the task.
				Action execute = () =>
				{
					try
					{
						ExecuteISO10360(config, tool, currpos, o_GoTo, o_PtMeas, o_SetMovesBufferLocked, o_EnableUser, ref compensatedDataQ, cts.Token);
					}
					catch (Exception)
					{
						PublishResult(ISO10360_RETURN_CODE.Isotest_UnexpectedError, new tISO10360Result(), config.StepGauge);
					}
				};
				// The task is started and not awaited, so the caller's thread returns immediately.
				Task task = new Task(execute);
				task.Start();
			}
			catch (OperationCanceledException)
			{
				o_IsoTestStatus(ISO10360_STATUS.Idle);
			}
			catch (Exception) //for all other exceptions
			{
				o_IsoTestStatus(ISO10360_STATUS.Idle);
			}

			return ISO10360_RETURN_CODE.Okay;
		}

		/// <summary>
		/// Callback for compensated probe points. It wraps the points and their tag in a
		/// TactileData and queues it for the Executor methods that read dataQ. measComplete is true
		/// only for MeasurementComplete, and every other return code queues the points with
		/// measComplete false.
		/// </summary>
		public void i_CompensatedPoints(Int32 tag, CALIB_RETURN_CODE ret, tProbePoint[] points)
		{
			TactileData m_tactiledata = new TactileData();
			m_tactiledata.tag = tag;
			m_tactiledata.cmmPoints = points;
			if (ret == CALIB_RETURN_CODE.MeasurementComplete)
			{
				m_tactiledata.measComplete = true;
			}
			else
			{
				m_tactiledata.measComplete = false;
			}
			lock (compensatedDataQ)
				compensatedDataQ.Enqueue(m_tactiledata);
		}

		void trace(Boolean p1, String p2, String p3)
		{
			MeasurementServer.trace(p1, p2, p3);
		}

		/// <summary>
		/// One evaluated length: which step, which repetition and which travel direction it belongs
		/// to, its nominal and measured length, and the touched point.
		/// </summary>
		struct tISO10360MeasurementPoint
		{
			public int StepID;
			public int RepetitionID;
			public int MeasurementDirection; // -1 = negative/decreasing/returning; 1 = positive/increasing/approaching
			public double TargetLength;
			public double MeasuredLength;
			public tVector MeasuredPoint;
		}

		/// <summary>
		/// Dispatches by test type. Only ISOTEST_10360_2 has a handler here.
		/// </summary>
		private void ExecuteISO10360(tISO10360Config config, tTool tool, tCmcPosition currpos, Func<Int32, tCmcPosition, RETURN_CODE> o_GoTo, Func<Int32, tCmcPosition, RETURN_CODE> o_PtMeas,
		  Func<Boolean, RETURN_CODE> o_SetMovesBufferLocked, Func<bool, bool, RETURN_CODE> o_EnableUser, ref Queue<TactileData> dataQ, CancellationToken cts)
		{
			switch (config.TestType)
			{
				case ISOTEST_TYPE.ISOTEST_10360_2:
					ExecuteISO10360_2(config, tool, currpos, o_GoTo, o_PtMeas, o_SetMovesBufferLocked, o_EnableUser, ref dataQ, cts);
					break;
				default:
					break;
			}
		}
		/// <summary>
		/// Steps run in a fixed order, and each depends on the one before it. Steps 1 to 4 stop at
		/// the first failure and publish an empty result with that failure's code. From step 5 on,
		/// evaluation and publishing run whatever the measurement returned.
		/// </summary>
		private void ExecuteISO10360_2(tISO10360Config config, tTool tool, tCmcPosition currpos, Func<Int32, tCmcPosition, RETURN_CODE> o_GoTo, Func<Int32, tCmcPosition, RETURN_CODE> o_PtMeas,
		  Func<Boolean, RETURN_CODE> o_SetMovesBufferLocked, Func<bool, bool, RETURN_CODE> o_EnableUser, ref Queue<TactileData> dataQ, CancellationToken ct)
		{
			ISO10360_RETURN_CODE i;

			// 1. Check ISO10360Config valid
			i = CheckISO10360Config(config);
			if (i != ISO10360_RETURN_CODE.Okay)
			{
				PublishResult(i, new tISO10360Result(), config.StepGauge);
				return;
			}

			// 2. Locate StepGauge, i.e. calc CoordinateSystem
			StepGauge stepgauge = new StepGauge(config.StepGauge);
			// The gauge is located by hand only when the StepGauge built from the config has no
			// coordinate system. The located origin and X/Y axes are then written back into
			// config.StepGauge. That same object is attached to the published result, so the
			// caller receives the located pose.
			if (stepgauge.CoordinateSystem == null)
			{
				i = LocateObject(stepgauge, tool.TipRadius, ref dataQ, ct);
				if (i != ISO10360_RETURN_CODE.Okay)
				{
					PublishResult(i, new tISO10360Result(), config.StepGauge);
					return;
				}
				config.StepGauge.LocationOrigin.I = stepgauge.CoordinateSystem.Origin.X;
				config.StepGauge.LocationOrigin.J = stepgauge.CoordinateSystem.Origin.Y;
				config.StepGauge.LocationOrigin.K = stepgauge.CoordinateSystem.Origin.Z;
				config.StepGauge.LocationX.I = stepgauge.CoordinateSystem.Xaxis.X;
				config.StepGauge.LocationX.J = stepgauge.CoordinateSystem.Xaxis.Y;
				config.StepGauge.LocationX.K = stepgauge.CoordinateSystem.Xaxis.Z;
				config.StepGauge.LocationY.I = stepgauge.CoordinateSystem.Yaxis.X;
				config.StepGauge.LocationY.J = stepgauge.CoordinateSystem.Yaxis.Y;
				config.StepGauge.LocationY.K = stepgauge.CoordinateSystem.Yaxis.Z;
			}

			// 3. Calculate touch path, theoretical and actual target lengths
			List<Tuple<int, double>> uniDirMeasPos_pos = null;
			List<Tuple<int, double>> uniDirMeasPos_neg = null;
			TTheoreticalPointArray path = new TTheoreticalPointArray();
			i = CalculateTouchPath(config, tool, stepgauge, ref uniDirMeasPos_pos, ref uniDirMeasPos_neg, ref path);
			if (i != ISO10360_RETURN_CODE.Okay)
			{
				PublishResult(i, new tISO10360Result(), config.StepGauge);
				return;
			}

            // 4. Ask user to start measurement
		    var res = o_RequestUserInput("Start automatic ISO10360 measurement?");
            if (res == 0) // Cancel
            {
                PublishResult(ISO10360_RETURN_CODE.Isotest_UserInputFailed, new tISO10360Result(), config.StepGauge);
                return;
            }

            // 5. Measure
            TMeasuredPointList measured = new TMeasuredPointList();
			// basket collects the points that measurement returns and is the list handed on to
			// evaluation.
			TMeasuredPointList basket = new TMeasuredPointList();
			basket.Clear();
			double maxAngleOffNormal = 4.0;
			RETURN_CODE ret = Executor.ExecuteTouchPath(path, maxAngleOffNormal, o_GoTo, o_PtMeas, o_EnableUser, o_SetMovesBufferLocked, ref dataQ, ref measured, ct);
			// Maps the Executor result onto a test code. Okay stays Okay, the listed measurement,
			// motion and data failures become Isotest_UserInputFailed, and anything else becomes
			// Isotest_UnexpectedError. The points measured so far are evaluated and published with
			// that code either way.
			switch (ret)
			{
				case RETURN_CODE.Okay:
					i = ISO10360_RETURN_CODE.Okay;
					break;
				case RETURN_CODE.CancelMeasurement:
				case RETURN_CODE.MvInvalidMeasurement:
				case RETURN_CODE.OutOfMemory:
				case RETURN_CODE.MaximumSpeed:
				case RETURN_CODE.MaximumAcceleration:
				case RETURN_CODE.CollisionDetected:
				case RETURN_CODE.NoMeasurement:
				case RETURN_CODE.MeasurementInterrupted:
				case RETURN_CODE.NoTouchPath:
				case RETURN_CODE.NotEnabled:
				case RETURN_CODE.NoDataCaptured:
				case RETURN_CODE.DataBufferChecksumError:
				case RETURN_CODE.UnknownFixedRelPos:
				case RETURN_CODE.IncompleteTouchPath:
				case RETURN_CODE.TrialTipcenterCalculationFails:
					i = ISO10360_RETURN_CODE.Isotest_UserInputFailed;
					break;
				default:
					i = ISO10360_RETURN_CODE.Isotest_UnexpectedError;
					break;
			}
			basket.AddRange(measured);

			// 6. Evaluate measurements
			tISO10360Result result = new tISO10360Result();
			CalculateISOTestResults(basket, config, stepgauge, tool, uniDirMeasPos_pos, uniDirMeasPos_neg, ref result);

			// 7. Return result
			PublishResult(i, result, config.StepGauge);
		}

		/// <summary>
		/// Groups deviations (measured minus target length) per StepID, one Averager per step, and
		/// returns each step's mean, maximum and minimum. For example, if step 2 has a positive-run
		/// deviation of +0.003 and a negative-run deviation of -0.001, it yields mean 0.001, max
		/// 0.003 and min -0.001. coord keeps the target of the last measurement seen for a step, so
		/// it is 0.0 for a step that has none.
		/// </summary>
		private void EvaluateMeasurements(tISO10360Config config, StepGauge stepgauge, List<tISO10360MeasurementPoint> measurements, ref double[] coord, ref double[] measAve, ref double[] measMax, ref double[] measMin)
		{
			Averager[] mAver = new Averager[config.Steps];
			for (int i = 0; i < config.Steps; i++)
			{
				mAver[i] = new Averager();
			}
			coord = new double[config.Steps];
			measAve = new double[config.Steps];
			measMax = new double[config.Steps];
			measMin = new double[config.Steps];
			// StepID comes from a loop bounded by config.Steps, so it always indexes inside these
			// arrays.
			for (int i = 0; i < measurements.Count; i++)
			{
				mAver[measurements[i].StepID].Add(measurements[i].MeasuredLength - measurements[i].TargetLength);
				coord[measurements[i].StepID] = measurements[i].TargetLength;
			}
			// Avg = Sum / n
			for (int i = 0; i < config.Steps; i++)
			{
				measAve[i] = mAver[i].Average;
				measMax[i] = mAver[i].Max;
				measMin[i] = mAver[i].Min;
			}
		}

		/// <summary>
		/// dataPoints[0] is the reference (tip centre), and every length is the distance from it.
		/// Points are laid out per repetition as Steps positive touches followed by Steps negative
		/// touches. With Steps = 3 and two repetitions, positive indices are 0-2 and 6-8, and
		/// negative indices are 3-5 and 9-11. Index 0 also serves as step 0 of the first positive
		/// run, so that entry's measured length is 0.
		/// </summary>
		private void CalculateISOTestResults(TMeasuredPointList dataPoints, tISO10360Config config, StepGauge stepgauge, tTool tool, List<Tuple<int, double>> uniDirMeasPos_pos, List<Tuple<int, double>> uniDirMeasPos_neg, ref tISO10360Result result)
		{
			List<tISO10360MeasurementPoint> tISO10360MeasurementPointlst = new List<tISO10360MeasurementPoint>();
			List<double> m_TargetLengths = new List<double>();
			List<double> m_MeasLengths = new List<double>();
			List<tVector> m_Points = new List<tVector>();
			Point3d center = null;
			int index = 0;
			// Tip Centre
			if (dataPoints.Count > index)
			{
				center = Conversion.ToPoint3d(dataPoints[index]);
				for (int r = 0; r < config.RepetitionCount; r++)
				{
					// +
					for (int i = 0; i < config.Steps; i++)
					{
						index = 2 * r * config.Steps + i;
						// Running out of points stops the current direction only. Later indices
						// are larger, so the following loops stop at once as well, and the result
						// holds only the points that exist.
						if (dataPoints.Count <= index)
						{
							break;
						}
						Point3d pt = Conversion.ToPoint3d(dataPoints[index]);
						Vector3d ed = new Vector3d(center, pt);
						tISO10360MeasurementPointlst.Add(new tISO10360MeasurementPoint
						{
							StepID = i,
							RepetitionID = r,
							MeasurementDirection = 1,
							TargetLength = uniDirMeasPos_pos[i].Item2,
							MeasuredLength = ed.Norm,
							MeasuredPoint = new tVector() { I = pt.X, J = pt.Y, K = pt.Z },
						});
						m_TargetLengths.Add(uniDirMeasPos_pos[i].Item2);
						m_MeasLengths.Add(ed.Norm);
						m_Points.Add(new tVector() { I = pt.X, J = pt.Y, K = pt.Z });
					}
					// -
					for (int i = 0; i < config.Steps; i++)
					{
						// Negative-direction lengths subtract twice the tip radius from the
						// centre-to-point distance. Targets come from the negative list in
						// reverse, so with three entries step 0 takes entry 2 and step 2 takes
						// entry 0.
						index = (2 * r + 1) * config.Steps + i;
						if (dataPoints.Count <= index)
						{
							break;
						}
						Point3d pt = Conversion.ToPoint3d(dataPoints[index]);
						Vector3d ed = new Vector3d(center, pt);
						tISO10360MeasurementPointlst.Add(new tISO10360MeasurementPoint
						{
							StepID = i,
							RepetitionID = r,
							MeasurementDirection = -1,
							TargetLength = uniDirMeasPos_neg[uniDirMeasPos_neg.Count - 1 - i].Item2,
							MeasuredLength = ed.Norm - 2.0 * tool.TipRadius,  // Correct
							MeasuredPoint = new tVector() { I = pt.X, J = pt.Y, K = pt.Z },
						});
						m_TargetLengths.Add(uniDirMeasPos_neg[uniDirMeasPos_neg.Count - 1 - i].Item2);
						m_MeasLengths.Add(ed.Norm - 2.0 * tool.TipRadius);
						m_Points.Add(new tVector() { I = pt.X, J = pt.Y, K = pt.Z });
					}
				}
			}
			double[] targets = null;
			double[] measMean = null;
			double[] measMax = null;
			double[] measMin = null;
			// EvaluateMeasurements allocates these arrays itself, one slot per configured step.
			EvaluateMeasurements(config, stepgauge, tISO10360MeasurementPointlst, ref targets, ref measMean, ref measMax, ref measMin);

			// The flat arrays (MeasuredLengths, TargetLengths, MeasuredPoints) follow collection
			// order: each repetition's positive steps, then its negative steps. The BiDir arrays
			// hold one value per step.
			result.nMeasurementSteps = config.Steps;
			result.BiDirTargetLengths = targets;
			result.BiDirMeasurementsAverage = measMean;
			result.BiDirMeasurementsMaximum = measMax;
			result.BiDirMeasurementsMinimum = measMin;
			result.MeasuredLengths = m_MeasLengths.ToArray();
			result.TargetLengths = m_TargetLengths.ToArray();
			result.MeasuredPoints = m_Points.ToArray();
		}

		/// <summary>
		/// Delegates to the step gauge. The caller passes its positive list as uniDirMeasPos and
		/// its negative list as biDirMeasPos.
		/// </summary>
		private ISO10360_RETURN_CODE CalculateTouchPath(tISO10360Config config, tTool tool, StepGauge stepgauge, ref List<Tuple<int, double>> uniDirMeasPos, ref List<Tuple<int, double>> biDirMeasPos, ref TTheoreticalPointArray path)
		{
			return stepgauge.CalcTouchPath(config, tool, ref uniDirMeasPos, ref biDirMeasPos, ref path);
		}

		/// <summary>
		/// Collects count manual touches from dataQ into basket, one Executor.MeasurePointManually
		/// call per touch. On the first failure it returns Axis_LocateFailed and leaves earlier
		/// points in basket. The Locate methods ignore this return and check basket.Count instead.
		/// </summary>
		public ISO10360_RETURN_CODE WaitForManualPoints(int count, ref Queue<TactileData> dataQ, ref TMeasuredPointList basket, CancellationToken ct)
		{
			TLocation loc = TLocation.Empty();
			TDirection dir = TDirection.Empty();
			for (int i = 0; i < count; i++)
			{
				RETURN_CODE ret = Executor.MeasurePointManually(ref loc, ref dir, ref dataQ, ct);
				if (ret != RETURN_CODE.Okay)
				{
					return ISO10360_RETURN_CODE.Axis_LocateFailed;
				}
				basket.Add(loc, dir, 0.0);
			}
			return ISO10360_RETURN_CODE.Okay;
		}

		/// <summary>
		/// Enables the user, shows the prompt and takes one manual touch as a point. A rejected
		/// enable, a cancelled prompt or a missing touch each return their own code and leave point
		/// unchanged.
		/// </summary>
		public ISO10360_RETURN_CODE LocatePoint(string usermessage, ref Point3d point, ref Queue<TactileData> dataQ, CancellationToken ct, StreamWriterFormat log)
		{
			RETURN_CODE re = o_EnableUser(true, false);
			if (re != RETURN_CODE.Okay)
			{
				return ISO10360_RETURN_CODE.AutomaticMeasurementNotAccepted;
			}
			var res = o_RequestUserInput(usermessage);
			if (res == 0) // Cancel
			{
				return ISO10360_RETURN_CODE.Isotest_UserInputFailed;
			}
		
			TMeasuredPointList basket = new TMeasuredPointList();
			WaitForManualPoints(1, ref dataQ, ref basket, ct);
			if (basket.Count != 1)
			{
				return ISO10360_RETURN_CODE.MeasureSTGaugeFailed;
			}
			if (log != null)
			{
				log.WriteLine("Locate Point PT1" + "\t" + "{0}" + "\t" + "{1}" + "\t" + "{2}", basket[0].Location.x, basket[0].Location.y, basket[0].Location.z);
			}
			point = Conversion.ToPoint3d(basket[0]);
			if (log != null)
			{
				log.WriteLine("Locate Point PT(point)" + "\t" + "{0}" + "\t" + "{1}" + "\t" + "{2}", point.X, point.Y, point.Z);
			}
			return ISO10360_RETURN_CODE.Okay;
		}

		/// <summary>
		/// Same flow as LocatePoint, but with two touches. The line is built with the second
		/// touched point as its first argument, so the order in which the user touches matters.
		/// </summary>
		public ISO10360_RETURN_CODE LocateLine(string usermessage, ref Line3d line, ref Queue<TactileData> dataQ, CancellationToken ct, StreamWriterFormat log)
		{
			RETURN_CODE re = o_EnableUser(true, false);
			if (re != RETURN_CODE.Okay)
			{
				return ISO10360_RETURN_CODE.AutomaticMeasurementNotAccepted;
			}
			var res = o_RequestUserInput(usermessage);
			if (res == 0) // Cancel
			{
				return ISO10360_RETURN_CODE.Isotest_UserInputFailed;
			}
			
			TMeasuredPointList basket = new TMeasuredPointList();
			WaitForManualPoints(2, ref dataQ, ref basket, ct);
			if (basket.Count != 2)
			{
				return ISO10360_RETURN_CODE.MeasureSTGaugeFailed;
			}
			if (log != null)
			{
				log.WriteLine("Locate Line PT1" + "\t" + "{0}" + "\t" + "{1}" + "\t" + "{2}", basket[0].Location.x, basket[0].Location.y, basket[0].Location.z);
				log.WriteLine("Locate Line PT2" + "\t" + "{0}" + "\t" + "{1}" + "\t" + "{2}", basket[1].Location.x, basket[1].Location.y, basket[1].Location.z);
			}
			line = new Line3d(Conversion.ToPoint3d(basket[1]), Conversion.ToPoint3d(basket[0]));
			if (log != null)
			{
				log.WriteLine("Locate Line LN(point/direction)" + "\t" + "{0}" + "\t" + "{1}" + "\t" + "{2}" + "\t" + "{3}" + "\t" + "{4}" + "\t" + "{5}",
					line.Point.X, line.Point.Y, line.Point.Z, line.Direction.X, line.Direction.Y, line.Direction.Z);
			}
			return ISO10360_RETURN_CODE.Okay;
		}

		/// <summary>
		/// Same flow with three touches, which define the plane in touch order.
		/// </summary>
		public ISO10360_RETURN_CODE LocatePlane(string usermessage, ref Plane3d plane, ref Queue<TactileData> dataQ, CancellationToken ct, StreamWriterFormat log)
		{
			RETURN_CODE re = o_EnableUser(true, false);
			if (re != RETURN_CODE.Okay)
			{
				return ISO10360_RETURN_CODE.AutomaticMeasurementNotAccepted;
			}
			
			var res = o_RequestUserInput(usermessage);
			if (res == 0) // Cancel
			{ 
				return ISO10360_RETURN_CODE.Isotest_UserInputFailed;
			}
		
			TMeasuredPointList basket = new TMeasuredPointList();
			WaitForManualPoints(3, ref dataQ, ref basket, ct);
			if (basket.Count != 3)
			{
				return ISO10360_RETURN_CODE.MeasureSTGaugeFailed;
			}
			if (log != null)
			{
				log.WriteLine("Locate Plane PT1" + "\t" + "{0}" + "\t" + "{1}" + "\t" + "{2}", basket[0].Location.x, basket[0].Location.y, basket[0].Location.z);
				log.WriteLine("Locate Plane PT2" + "\t" + "{0}" + "\t" + "{1}" + "\t" + "{2}", basket[1].Location.x, basket[1].Location.y, basket[1].Location.z);
				log.WriteLine("Locate Plane PT3" + "\t" + "{0}" + "\t" + "{1}" + "\t" + "{2}", basket[2].Location.x, basket[2].Location.y, basket[2].Location.z);
			}
			plane = new Plane3d(Conversion.ToPoint3d(basket[0]), Conversion.ToPoint3d(basket[1]), Conversion.ToPoint3d(basket[2]));
			if (log != null)
			{
				log.WriteLine("Locate Plane PL(point/vector)" + "\t" + "{0}" + "\t" + "{1}" + "\t" + "{2}" + "\t" + "{3}" + "\t" + "{4}" + "\t" + "{5}",
					plane.Point.X, plane.Point.Y, plane.Point.Z, plane.Normal.Direction.X, plane.Normal.Direction.Y, plane.Normal.Direction.Z);
			}
			return ISO10360_RETURN_CODE.Okay;
		}

		/// <summary>
		/// Builds the gauge coordinate system from three manual features, taken in order: a top
		/// plane, a side line and a front point. dataQ is cleared under its lock before each
		/// feature so that touches left from an earlier step are not counted. Any failure returns
		/// at once, and the gauge's coordinate system is left as it was.
		/// </summary>
		public ISO10360_RETURN_CODE LocateObject(StepGauge stepgauge, double tipRadius, ref Queue<TactileData> dataQ, CancellationToken ct)
		{
			ISO10360_RETURN_CODE ret;
			StreamWriterFormat log = null;
			Plane3d plane = new Plane3d();
			lock (dataQ)
				dataQ.Clear();
			ret = LocatePlane("Please take 3 points at the top of the step gauge", ref plane, ref dataQ, ct, log);
			if (ret != ISO10360_RETURN_CODE.Okay)
			{
				return ret;
			}
			Line3d line = new Line3d();
			lock (dataQ)
				dataQ.Clear();
			ret = LocateLine("Please take 2 points along the side" + "\n" + "(first point close to the end of the step gauge," + "\n" +
				"second point close to the front)", ref line, ref dataQ, ct, log);
			if (ret != ISO10360_RETURN_CODE.Okay)
			{
				return ret;
			}
			Point3d front = new Point3d();
			lock (dataQ)
				dataQ.Clear();
			ret = LocatePoint("Please take 1 point at the front", ref front, ref dataQ, ct, log);
			if (ret != ISO10360_RETURN_CODE.Okay)
			{
				return ret;
			}

			stepgauge.CoordinateSystem = new Coord3d(plane, line, front);
			if (log != null)
			{
				log.WriteLine("Locate Stepgauge CS(origin/vector x/vector y/vector z)" + "\t" +
					"{0}" + "\t" + "{1}" + "\t" + "{2}" + "\t" + "{3}" + "\t" + "{4}" + "\t" + "{5}" + "\t" +
					"{6}" + "\t" + "{7}" + "\t" + "{8}" + "\t" + "{9}" + "\t" + "{10}" + "\t" + "{11}",
					stepgauge.CoordinateSystem.Origin.X, stepgauge.CoordinateSystem.Origin.Y, stepgauge.CoordinateSystem.Origin.Z,
					stepgauge.CoordinateSystem.Xaxis.Direction.X, stepgauge.CoordinateSystem.Xaxis.Direction.Y, stepgauge.CoordinateSystem.Xaxis.Direction.Z,
					stepgauge.CoordinateSystem.Yaxis.Direction.X, stepgauge.CoordinateSystem.Yaxis.Direction.Y, stepgauge.CoordinateSystem.Yaxis.Direction.Z,
					stepgauge.CoordinateSystem.Zaxis.Direction.X, stepgauge.CoordinateSystem.Zaxis.Direction.Y, stepgauge.CoordinateSystem.Zaxis.Direction.Z
					);
			}
			// The coordinate system is at the end of the step gauge.
			// From here, we have to move, so that we touch the balls at the edge.
			// We move by the tip radius in direction of the 3 axes.
			stepgauge.CoordinateSystem.Origin = stepgauge.CoordinateSystem.Origin.Translate(stepgauge.CoordinateSystem.Xaxis.Normalized * tipRadius);
			// Each shift starts from the result of the previous one. With tipRadius 1.5 the origin
			// moves 1.5 along each normalised axis, which is about 2.6 in total when the axes are
			// mutually perpendicular.
			stepgauge.CoordinateSystem.Origin = stepgauge.CoordinateSystem.Origin.Translate(stepgauge.CoordinateSystem.Yaxis.Normalized * tipRadius);
			stepgauge.CoordinateSystem.Origin = stepgauge.CoordinateSystem.Origin.Translate(stepgauge.CoordinateSystem.Zaxis.Normalized * tipRadius);

			if (log != null)
			{
				log.WriteLine("Locate Stepgauge CS+tip(origin/vector x/vector y/vector z)" + "\t" +
					"{0}" + "\t" + "{1}" + "\t" + "{2}" + "\t" + "{3}" + "\t" + "{4}" + "\t" + "{5}" + "\t" +
					"{6}" + "\t" + "{7}" + "\t" + "{8}" + "\t" + "{9}" + "\t" + "{10}" + "\t" + "{11}",
					stepgauge.CoordinateSystem.Origin.X, stepgauge.CoordinateSystem.Origin.Y, stepgauge.CoordinateSystem.Origin.Z,
					stepgauge.CoordinateSystem.Xaxis.Direction.X, stepgauge.CoordinateSystem.Xaxis.Direction.Y, stepgauge.CoordinateSystem.Xaxis.Direction.Z,
					stepgauge.CoordinateSystem.Yaxis.Direction.X, stepgauge.CoordinateSystem.Yaxis.Direction.Y, stepgauge.CoordinateSystem.Yaxis.Direction.Z,
					stepgauge.CoordinateSystem.Zaxis.Direction.X, stepgauge.CoordinateSystem.Zaxis.Direction.Y, stepgauge.CoordinateSystem.Zaxis.Direction.Z
					);
				log.WriteLine("Locate Stepgauge (block count)" + "\t" + "{0}", stepgauge.BlockCount);
				log.WriteLine("Locate Stepgauge (block: length/width/gap)" + "\t" + "{0}" + "\t" + "{1}" + "\t" + "{2}", stepgauge.Block.Length, stepgauge.Block.Width, stepgauge.Block.Gap);
				log.WriteLine("Locate Stepgauge (rail: length)" + "\t" + "{0}", stepgauge.Rail.Length);
				log.WriteLine("Locate Stepgauge (safe distance)" + "\t" + "{0}", stepgauge.SafeDistance);
				log.WriteLine("Locate Stepgauge (safe direction: point/vector)" + "\t" + "{0}" + "\t" + "{1}" + "\t" + "{2}" + "\t" + "{3}" + "\t" + "{4}" + "\t" + "{5}",
					stepgauge.SafeMoveDirection.X, stepgauge.SafeMoveDirection.Y, stepgauge.SafeMoveDirection.Z,
					stepgauge.SafeMoveDirection.Direction.X, stepgauge.SafeMoveDirection.Direction.Y, stepgauge.SafeMoveDirection.Direction.Z);
			}
			return ISO10360_RETURN_CODE.Okay;
		}

		/// <summary>
		/// Rejects a test type of none, zero repetitions, a negative touch depth and fewer than 3
		/// steps. For example, Steps = 2 returns Isotest_Invalid_Config before any motion or user
		/// prompt.
		/// </summary>
		private ISO10360_RETURN_CODE CheckISO10360Config(tISO10360Config config)
		{
			if (config.TestType == ISOTEST_TYPE.ISOTEST_NONE)
			{
				return ISO10360_RETURN_CODE.Isotest_Invalid_Type;
			}
			if (config.RepetitionCount == 0)
			{
				return ISO10360_RETURN_CODE.Isotest_Invalid_Config;
			}
			if (config.TouchDepth < 0.0)
			{
				return ISO10360_RETURN_CODE.Isotest_Invalid_Config;
			}
			if (config.Steps < 3)
			{
				return ISO10360_RETURN_CODE.Isotest_Invalid_Config;
			}
			return ISO10360_RETURN_CODE.Okay;
		}

		/// <summary>
		/// Clears the running flag first, so a new test can start even if the handler check below
		/// fails. A failure reports Idle with the failure code. Success reports Completed with
		/// Isotest_Completed rather than Okay and then re-enables the user. The given step gauge
		/// config is attached to the result in both cases.
		/// </summary>
		private void PublishResult(ISO10360_RETURN_CODE ret, tISO10360Result result, tStepGauge stepgauge)
		{
			m_ISOTestInProgress = 0;
			if (o_ExecutedISO10360Test == null || o_IsoTestStatus == null || o_EnableUser == null)
			{
				trace(true, "MeasurementServer.PublishResult", "problem in event setup!");
				return;
			}
			result.StepGauge = stepgauge;

			if (ret != ISO10360_RETURN_CODE.Okay)
			{
				o_IsoTestStatus(ISO10360_STATUS.Idle);
				o_ExecutedISO10360Test(ret, result);
			}
			else
			{
				o_IsoTestStatus(ISO10360_STATUS.Completed);
				o_ExecutedISO10360Test(ISO10360_RETURN_CODE.Isotest_Completed, result);
				o_EnableUser(true, false);
			}
		}
	}
}
