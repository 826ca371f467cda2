/*
 * Drives a coordinate-measuring machine through a motion controller. Queued move, circular-move
 * and probe commands are fed into the controller's move buffer, and the controller's reported move
 * tag is matched back to those commands. execQueuedCMD sends pending commands up to
 * MAX_CMD_IN_WPC_QUEUE, giving each a controller tag and, for probe moves, extending the target
 * along the approach direction. cncMoveManagement then reads the current tag and moving flag,
 * completes every command ahead of that tag with a routed-point or probed-point report, and
 * refills the buffer. The probe-point helpers pull sensed points from the driver, keeping extras
 * in a shared buffer queue or appending them to the scan data. nElemInDMEqueue, prevWpcTag,
 * m_StartPoint and m_LastSegment are shared state that has to stay in step with m_CMDqueue.
 */
using Microsoft.VisualBasic;
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Threading;
using System.Globalization;

namespace Vallerix.Cmm.Server.Devices
{
	public partial class WPC_CMM : IWPC_CMM
	{
		/// <summary>
		/// Upper bound on commands held in the controller buffer at once; execQueuedCMD stops
		/// sending when nElemInDMEqueue reaches it and returns early without sending if it is
		/// already there.
		/// </summary>
		public const int MAX_CMD_IN_WPC_QUEUE = 180;

		private const bool ALLOW_CONSECUTIVE_MEASURES = true;
		
		private const int CHANGE_M949_TIMEOUT = 3000;
		
		private const int INTERVAL_POLLING_TIMER = 75;
		
		private const int INTERVAL_SCANNING_TIMER = 50;

		private const int ACT_POS_RATE = 3;

		private const int RS232_ADDITIONAL_TIME_FACTOR = 3;
		
		private const int PASSIVE_MODE_TIME_FACTOR = 10;

		private const int INIT_LASER_TIMEOUT = 1000;
		
		private const int DEFAULT_DWELL_TIME = 200;

		/// <summary>
		/// Count of commands sent to the controller and not yet completed. execQueuedCMD increments
		/// it once per command sent, and every removal from m_CMDqueue on completion decrements it.
		/// At zero, execQueuedCMD rereads the live position and reseeds prevWpcTag, and
		/// cncMoveManagement ignores controller reports.
		/// </summary>
		public int nElemInDMEqueue;
		/// <summary>
		/// Move tag last reported by the controller, copied from moveId in cncMoveManagement and
		/// used by endPathTillErr.
		/// </summary>
		private int currWpcTag;
		/// <summary>
		/// Tag of the command the controller was last known to be running. When cncMoveManagement
		/// sees a tag different from this, every command queued ahead of the new tag is treated as
		/// finished.
		/// </summary>
		private int prevWpcTag;

		protected WPCInterface wpcInterface;
		
		private WPC_PH m_PH;
		private WPC_TOOLS m_Tools;
	
		private System.Threading.Thread m_tmrPolling;
		private bool m_StopFlag;
		
		private bool m_CmmInit;
		
		public Vallerix.Cmm.Server.Devices.Interface.SERVER_CMM_MODE m_currCMMMode;
		public Vallerix.Cmm.Server.Devices.Interface.SERVER_CMM_MODE m_prevCMMMode;

		public Vallerix.Cmm.Driver.Interface.v400.CMM_MODES m_currWPCMode;
		public Vallerix.Cmm.Driver.Interface.v400.CMM_MODES m_prevWPCMode;

		public Vallerix.Cmm.Server.Devices.Interface.CMM_ERROR m_currCMMERR;
		public Vallerix.Cmm.Server.Devices.Interface.CMM_ERROR m_prevCMMERR;
		public Vallerix.Cmm.Server.Devices.Interface.WPC_ERROR m_currWPCERR;
		public Vallerix.Cmm.Server.Devices.Interface.WPC_ERROR m_prevWPCERR;
		
		public Vallerix.Cmm.Server.Devices.Interface.CMM_HOME_STATUS m_currSTS;
		public Vallerix.Cmm.Server.Devices.Interface.CMM_HOME_STATUS m_prevSTS;
		
		public Vallerix.Cmm.Server.Devices.Interface.tCmcPosition m_currPOS;
		public Vallerix.Cmm.Server.Devices.Interface.tCmcPosition m_prevPOS;

		public Vallerix.Cmm.Server.Devices.Interface.CMM_CALIB_STATUS m_currCalibSTS;
		public Vallerix.Cmm.Server.Devices.Interface.CMM_CALIB_STATUS m_prevCalibSTS;

		public int nElemInWPCqueue;
		public Vallerix.Cmm.Server.Devices.Interface.tCmcPosition m_LastRoutedPoint;
		public Vallerix.Cmm.Driver.Interface.v400.tProbePoint m_LastProbedPoint;

		/// <summary>
		/// Point from which the next probe move approaches its target. It is taken from the live
		/// position when the controller buffer is empty, and it moves to each move or circular-move
		/// target as that command is sent.
		/// </summary>
		public Vallerix.Cmm.Server.Devices.Interface.tCmcPosition m_StartPoint;
		/// <summary>
		/// Type of the last segment sent, kept by searchDistMNG and read by consecutiveMeasures to
		/// spot two probe commands in a row.
		/// </summary>
		public QueuedCMD.CMD_TYPE m_LastSegment;

		public bool m_JoystickEnabled;
		public bool m_AutoEnabled;
		public bool m_OpticalEnabled;
		
		public bool m_HomeInProcess;
		public bool m_CalibInProgress;
		public bool m_PHRotInProgress;
		public bool m_MoveInProgress;
		public bool m_ScanInProgress;
		
		public SCANNING_STEP m_ScanningStep;
		
		public TOOL_CONFIG m_ActiveTool = new TOOL_CONFIG();
		public int m_ActiveProbe;
		
		public Vallerix.Cmm.Server.Devices.Interface.CMM_ALIGN_STATUS m_IsToolAligned;
		
		private System.Action<Vallerix.Cmm.Driver.Interface.v400.CMM_MODES> onCmmModeChanged;
		
		private System.Action<Vallerix.Cmm.Server.Devices.Interface.CMM_ERROR> onCmmError;
		
		private System.Action<Vallerix.Cmm.Server.Devices.Interface.tCmcPosition> onPositionChanged;
		
		private System.Action<Vallerix.Cmm.Server.Devices.Interface.CMM_HOME_STATUS> onHomeStatus;
		
		private System.Action<int, Vallerix.Cmm.Server.Devices.Interface.EOM_STATUS, Vallerix.Cmm.Server.Devices.Interface.tCmcPosition> onRoutedPoint;
		
		private System.Action<int, Vallerix.Cmm.Server.Devices.Interface.MEAS_STATUS, Vallerix.Cmm.Driver.Interface.v400.tProbePoint[]> onProbedPoint;
		
		private System.Action<Vallerix.Cmm.Server.Devices.Interface.CMM_CALIB_STATUS> onCalibStatus;
		
		private System.Action<Vallerix.Cmm.Server.Devices.Interface.CALIB_RETURN_CODE, Vallerix.Cmm.Server.Devices.Interface.tCalibrationResult> onCalibrated;
		
		private System.Action<Vallerix.Cmm.Server.Devices.Interface.CALIB_RETURN_CODE, Vallerix.Cmm.Server.Devices.Interface.tCalibrationResult> onQualified;
		
		private System.Action<Vallerix.Cmm.Server.Devices.Interface.CALIB_RETURN_CODE, Vallerix.Cmm.Server.Devices.Interface.tCalibrationResult> onValidated;
		
		private System.Action<Vallerix.Cmm.Server.Devices.Interface.CMM_ALIGN_STATUS, Vallerix.Cmm.Server.Devices.Interface.PH_ERROR> onAlignStatus;
		
		private System.Action<Vallerix.Cmm.Server.Devices.Interface.tAlignment> onAlignment;
		
		private System.Action<Vallerix.Cmm.Server.Devices.Interface.CMM_ABORT_STATUS> onAbortStatus;
		
		private System.Action<Vallerix.Cmm.Server.Devices.Interface.ISO10360_RETURN_CODE, Vallerix.Cmm.Server.Devices.Interface.tISO10360Result> onIso10360Result;
		
		private System.Action<Vallerix.Cmm.Server.Devices.Interface.ISO10360_STATUS> onIso10360Status;
		
		private System.Action<Vallerix.Cmm.Server.Devices.Interface.ZRZ_RETURN_CODE, Vallerix.Cmm.Server.Devices.Interface.tZRZResult> onZrzResult;
		
		private System.Action<Vallerix.Cmm.Server.Devices.Interface.ZRZ_STATUS> onZrzStatus;
		
		private System.Func<string, int> cmcRequestUserInput;
		
		private System.Func<Vallerix.Cmm.Driver.Interface.v400.tResponse> cmcStartSession;
		
		private System.Func<Vallerix.Cmm.Driver.Interface.v400.tResponse> cmcEndSession;
		
		private System.Func<string, string, Vallerix.Cmm.Driver.Interface.v400.tResponse> cmcSetProp;
		
		private Vallerix.Cmm.Server.Devices.Interface.d_Cmc_GetProp cmcGetProp;
		
		private Vallerix.Cmm.Server.Devices.Interface.d_Cmc_EnumProp cmcEnumProp;
		
		private Vallerix.Cmm.Server.Devices.Interface.d_Cmc_EnumAllProp cmcEnumAllProp;
		
		private Vallerix.Cmm.Server.Devices.Interface.d_Cmc_GetXtdStatus cmcGetXtdStatus;
		
		private Vallerix.Cmm.Server.Devices.Interface.d_Cmc_GetStatus cmcGetStatus;
		
		private System.Func<Vallerix.Cmm.Driver.Interface.v400.CMM_MODES, Vallerix.Cmm.Driver.Interface.v400.tResponse> cmcSetMode;
		
		private System.Func<bool, Vallerix.Cmm.Driver.Interface.v400.tResponse> cmcProbeSetEnabled;
		
		private Vallerix.Cmm.Server.Devices.Interface.d_Cmc_Probe_GetDesiredDeflection cmcProbeGetDesiredDeflection;
		
		private Vallerix.Cmm.Server.Devices.Interface.d_Cmc_Probe_GetActualDeflection cmcProbeGetActualDeflection;
		
		private Vallerix.Cmm.Server.Devices.Interface.d_Cmc_Probe_GetMaximumDeflection cmcProbeGetMaximumDeflection;
		
		private System.Func<double, Vallerix.Cmm.Driver.Interface.v400.tResponse> cmcProbeSetDesiredDeflection;
		
		private System.Func<Vallerix.Cmm.Driver.Interface.v400.tDeflection, Vallerix.Cmm.Driver.Interface.v400.tResponse> cmcProbeSetDeflection;
		
		private System.Func<double, Vallerix.Cmm.Driver.Interface.v400.tResponse> cmcProbeSetMinimumDeflectionForMeas;
		
		private System.Func<Vallerix.Cmm.Driver.Interface.v400.tMatrix, Vallerix.Cmm.Driver.Interface.v400.tResponse> cmcProbeSetCalibrationMatrix;
		
		private Vallerix.Cmm.Server.Devices.Interface.d_Cmc_Probe_GetCalibrationMatrix cmcProbeGetCalibrationMatrix;
		
		private System.Func<bool, Vallerix.Cmm.Driver.Interface.v400.tResponse> cmcProbeSetZeroDeflectionProbePointsEnabled;

		private Vallerix.Cmm.Server.Devices.Interface.d_Cmc_Probe_GetZeroDeflectionOffset cmcProbeGetZeroDeflectionOffset;

		private Vallerix.Cmm.Server.Devices.Interface.d_Cmc_Controller_Send cmcControllerSend;
		
		private Vallerix.Cmm.Server.Devices.Interface.d_Cmc_SetMoves cmcSetMoves;

		private System.Func<bool, Vallerix.Cmm.Driver.Interface.v400.tResponse> cmcSetMovesBufferLocked;

		private System.Func<bool, Vallerix.Cmm.Driver.Interface.v400.tResponse> cmcSetEndOfSequence;
		
		private Vallerix.Cmm.Server.Devices.Interface.d_Cmc_GetProbePoints cmcGetProbePoints;
		
		private Vallerix.Cmm.Server.Devices.Interface.d_Cmc_OpticalGetProbePoints cmcOpticalGetProbePoints;
		
		private Vallerix.Cmm.Server.Devices.Interface.d_Cmc_OpticalGetStatus cmcOpticalGetStatus;
		
		private System.Func<Vallerix.Cmm.Driver.Interface.v400.tResponse> cmcOpticalClearBuffer;

		private System.Func<Vallerix.Cmm.Driver.Interface.v400.tResponse> cmcOpticalStartDataAcquisition;
		
		private System.Func<Vallerix.Cmm.Driver.Interface.v400.tResponse> cmcOpticalStopDataAcquisition;
		
		private System.Func<bool, Vallerix.Cmm.Driver.Interface.v400.tResponse> cmcOpticalSetTriggersEnabled;

		private Vallerix.Cmm.Server.Devices.Interface.d_Cmc_ProbeHead_Send cmcProbeHeadSend;

		private System.Func<Vallerix.Cmm.Server.Devices.Interface.tCalibrationConfig, Vallerix.Cmm.Server.Devices.Interface.tTool, Vallerix.Cmm.Server.Devices.Interface.tCmcPosition, Vallerix.Cmm.Server.Devices.Interface.CALIB_RETURN_CODE> calibrateHandler;
		
		private System.Func<Vallerix.Cmm.Server.Devices.Interface.tCalibrationConfig, Vallerix.Cmm.Server.Devices.Interface.tTool, Vallerix.Cmm.Server.Devices.Interface.tCmcPosition, Vallerix.Cmm.Server.Devices.Interface.CALIB_RETURN_CODE> qualifyHandler;
		
		private System.Func<Vallerix.Cmm.Server.Devices.Interface.tValidationConfig, Vallerix.Cmm.Server.Devices.Interface.tTool, Vallerix.Cmm.Server.Devices.Interface.tCmcPosition, Vallerix.Cmm.Server.Devices.Interface.CALIB_RETURN_CODE> validateHandler;
		
		private System.Func<Vallerix.Cmm.Server.Devices.Interface.tTool, Vallerix.Cmm.Server.Devices.Interface.CALIB_RETURN_CODE> toolCalibHandler;
		
		private System.Func<int, Vallerix.Cmm.Driver.Interface.v400.tProbePoint[], Vallerix.Cmm.Driver.Interface.v400.tLineScanPoint[], bool, Vallerix.Cmm.Server.Devices.Interface.CALIB_RETURN_CODE> scanCalibPointsHandler;
		
		private System.Func<int, Vallerix.Cmm.Driver.Interface.v400.tProbePoint[], bool, Vallerix.Cmm.Server.Devices.Interface.CALIB_RETURN_CODE> calibPointsHandler;
		
		private System.Func<Vallerix.Cmm.Server.Devices.Interface.RETURN_CODE> abortHandler;
		
		private Vallerix.Cmm.Server.Calibration.d_TransformDeflection transformDeflection;
		
		private Vallerix.Cmm.Server.Calibration.d_TransformPoints transformPoints;
		
		private Vallerix.Cmm.Server.Calibration.d_TransformVector transformVector;
		
		private Vallerix.Cmm.Server.Calibration.d_TransformMatrix transformMatrix;
		
		private Vallerix.Cmm.Server.Calibration.d_GetDefaultMatrix getDefaultMatrix;
		
		private System.Func<Vallerix.Cmm.Server.Devices.Interface.tISO10360Config, Vallerix.Cmm.Server.Devices.Interface.tTool, Vallerix.Cmm.Server.Devices.Interface.tCmcPosition, Vallerix.Cmm.Server.Devices.Interface.ISO10360_RETURN_CODE> iso10360Handler;
		
		private System.Func<Vallerix.Cmm.Server.Devices.Interface.tZRZConfig, Vallerix.Cmm.Server.Devices.Interface.tTool, Vallerix.Cmm.Server.Devices.Interface.tCmcPosition, Vallerix.Cmm.Server.Devices.Interface.ZRZ_RETURN_CODE> zrzHandler;
		
		private System.Action onStart;
		
		private System.Action onStop;
		
		private bool last_isMoving = false;
		private int delay_isMoving = 0;

		public bool m_IsOpticalProbeEnabled;

		
		public int m_knownPointsN;
		public int m_PointsSentToCNC;
		
		/// <summary>
		/// Accumulated scan result; PickSensedPoints raises scanPoints by exactly the number of
		/// points it appends to scanData, so the two stay equal.
		/// </summary>
		public Vallerix.Cmm.Server.Devices.Interface.tScanData m_scanData;
		public Vallerix.Cmm.Server.Devices.Interface.tCmcPosition m_retractPNT;
		
		private bool m_EndOfScanningPath;
		
		private double m_ScanProbeDefl;
		
		public int m_wpcTAG;

		/// <summary>
		/// Drains the driver by fetching probe points until a fetch returns none or fails, then
		/// empties the local buffer queue, so the next GetProbedPoint sees only points sensed after
		/// this call. Fetched points are dropped, not stored.
		/// </summary>
		public void CleanSensedPoints()
		{
			int n = 0;
			bool returnCode;
			Vallerix.Cmm.Driver.Interface.v400.tProbePoint[] tPoints = null;

			do {
				returnCode = CmmGetProbePoints(ref tPoints, ref n);
				if (returnCode == false) {
					trace(true, "BufferedPointsController.CleanSensedPoints", "failed");
					break;
				} else {
					trace(true, "BufferedPointsController.CleanSensedPoints", "number of points = " 
					                                                 + n.ToString());
				}
			} while (n != 0);

			// discard buffer
			trace(true, "BufferedPointsController.CleanSensedPoints", "buffer points = " 
			      + buffer.Count.ToString());
			buffer.Clear();
		}

		/// <summary>
		/// Returns the oldest probed point, taking from the local buffer first and from a new
		/// driver fetch only when the buffer is empty. Any fetched points not returned go to the
		/// back of the buffer, so later calls still get them in order. Returns false if a fetch
		/// fails or no point turns up within about one second.
		/// </summary>
		public bool GetProbedPoint(ref Vallerix.Cmm.Driver.Interface.v400.tProbePoint point)
		{
			bool returnCode;
			int n = 0;
			bool _ret = true;
			Vallerix.Cmm.Driver.Interface.v400.tProbePoint[] tPoints = null;

			Stopwatch sWatch = new Stopwatch();
			sWatch.Start();
			// At least one fetch is made even when the buffer already holds a point, so newly
			// sensed points are queued behind older ones. The loop ends when a fetch brings
			// points, the buffer has any, or one second has passed.
			do {
                returnCode = CmmGetProbePoints(ref tPoints, ref n);
                if (returnCode == false)
                {
                    trace(true, "BufferedPointsController.GetProbedPoint", "failed!");
                    return false;  // failed but there are no points
                }
				else {
					trace(true, "BufferedPointsController.GetProbedPoint", "number of points = " 
					                                                 + n.ToString());	
					
				}
				// The timeout is checked after the fetch, so points from the last fetch before
				// timing out are still used.
				if (sWatch.ElapsedMilliseconds > 1000) {
					trace(true, "BufferedPointsController.GetProbedPoint", "No PROBED_POINT within 1 sec!");
					break;
				}
			} while (n <= 0 && buffer.Count <= 0);

			// copy the oldest point
			int points_copied = 0;
			// Example: the buffer holds A and the fetch returns B and C; A is returned and B, C
			// are queued after it. With an empty buffer the same fetch returns B and queues only
			// C, because points_copied is then 1 and index 0 is skipped.
			if (buffer.Count > 0) {
				point = buffer.Dequeue();
			} else if(n > 0) {
				point = tPoints[0];
				points_copied = 1;
			} else {
				// Reached only after the timeout, with nothing buffered and nothing fetched; point
				// is left as passed in.
				trace(true, "BufferedPointsController.GetProbedPoint", "ERROR Expected PROBED_POINT");
				_ret = false;
			}
			
			// put the rest of the points in the buffer
			if (n > 0)
				for(int j = points_copied; j < tPoints.Length; j++){
					buffer.Enqueue(tPoints[j]);
				}
			return _ret;
		}

		/// <summary>
		/// Fetches the driver's currently sensed points as one batch, without reading or filling
		/// the local buffer. With pointsRequired it polls until at least one point arrives, a fetch
		/// fails (returns false) or about one second passes; a timeout still returns true, with
		/// whatever the last fetch gave. Without pointsRequired one fetch is made, its return code
		/// is not checked, and the result is true.
		/// </summary>
		public bool GetProbedPoints(ref Vallerix.Cmm.Driver.Interface.v400.tProbePoint[] points, 
                                    bool pointsRequired = true)
		{
			bool _ret = true; // successful; failed = false;
			int n = 0;

			// Starts as an empty array rather than null, so with no points the caller gets an
			// empty array unless the driver assigns something else.
			Vallerix.Cmm.Driver.Interface.v400.tProbePoint[] tPoints = new Vallerix.Cmm.Driver.Interface.v400.tProbePoint[0];

			bool returnCode;

			if (pointsRequired)
			{
				Stopwatch sWatch = new Stopwatch();
				sWatch.Start();
				do {
					returnCode = CmmGetProbePoints(ref tPoints, ref n);
					if (returnCode == false) {
						trace(true, "BufferedPointsController.GetProbedPoints",  "failed!");
						return false;  // failed but there are no points
					} else {
						trace(true, "BufferedPointsController.GetProbedPoints",  "number of points = " 
						                                                + n.ToString());						
					}
					if (sWatch.ElapsedMilliseconds > 1000) {
						trace(true, "BufferedPointsController.GetProbedPoints", "No PROBED_POINT within 1 sec");
						break;
					}
				} while (n == 0);
			} else {
				returnCode = CmmGetProbePoints(ref tPoints, ref n);
			}

			points = tPoints;

			return _ret;
		}


		/// <summary>
		/// Fetches whatever points the driver holds, once and without waiting, and appends them to
		/// m_scanData. On a failed or empty fetch the scan data is left unchanged.
		/// </summary>
		public void PickSensedPoints(int maxNumberOfPoints = -1)
		{
			// maxNumberOfPoints = whole list: this is current behaviour
			int n = 0;
			bool returnCode;
			Vallerix.Cmm.Driver.Interface.v400.tProbePoint[] tPoints = null;

			returnCode = CmmGetProbePoints(ref tPoints, ref n);

			if (returnCode == false) {
				trace(true, "BufferedPointsController.PickSensedPoints", "FAILED");
				return;
			} else {
				trace(true, "BufferedPointsController.PickSensedPoints", "number of points = " 
				                                                + n.ToString());
			}

			if (n == 0) { return;}

			// Example: scanPoints at 40 and a fetch of 5 points gives 45, with the five points
			// appended in the order the driver returned them.
			m_scanData.scanPoints = m_scanData.scanPoints + n;
			trace(true, "BufferedPointsController.PickSensedPoints:", "new dimension array = " +
				                                                       m_scanData.scanPoints.ToString());

			foreach (Vallerix.Cmm.Driver.Interface.v400.tProbePoint point in tPoints)
			{
				m_scanData.scanData.Add(point);
			} 
		}

        /// <summary>
        /// Sends pending queued commands to the controller in queue order until the controller
        /// buffer reaches MAX_CMD_IN_WPC_QUEUE or a CMM error is found. Each command sent is marked
        /// in progress and counted in nElemInDMEqueue. Command types other than the four handled
        /// stay pending and are never sent here. cncMoveManagement calls this again whenever
        /// commands complete, refilling the buffer bit by bit.
        /// </summary>
        public void execQueuedCMD()
        {
            if (this.m_CMDqueue.Count == 0) {
                trace(true, "WPC_CMM.WPCMoves.execQueuedCMD", "m_CMDqueue Empty");
                return;
            }
            
            if (nElemInDMEqueue >= MAX_CMD_IN_WPC_QUEUE) {
                trace(true, "WPC_CMM.WPCMoves.execQueuedCMD", "WPC BUFFER FULL - Give up");
                return;
            }

            // An empty controller buffer means there is no earlier target to approach from, so the
            // live position becomes the start point for probe direction and the last segment
            // counts as a plain move. If the position can't be read, nothing is sent.
            if (nElemInDMEqueue == 0) {
                bool result;
                Vallerix.Cmm.Server.Devices.Interface.tCmcPosition tgtPOS;
                tgtPOS = new Vallerix.Cmm.Server.Devices.Interface.tCmcPosition();
                result = this.wpcGetCurrentPoint(ref tgtPOS);
                if (result == false) {
                    trace(true, "WPC_CMM.WPCMoves.execQueuedCMD", "could not store current position - Give up");
                    return;
                }
                this.m_StartPoint = tgtPOS;
                this.m_LastSegment = QueuedCMD.CMD_TYPE.CMD_MOVE;
            }

            foreach (QueuedCMD objCMD in this.m_CMDqueue)
            {
                // Commands already sent stay in m_CMDqueue until completed, so only those still
                // pending are considered.
                if (objCMD.Status != QueuedCMD.CMD_STATUS.CMD_PENDING) {
                    continue;
                }
                switch (objCMD.cmdType)
                {
                    case QueuedCMD.CMD_TYPE.CMD_MOVE:
                    case QueuedCMD.CMD_TYPE.CMD_PROBE:
                    case QueuedCMD.CMD_TYPE.CMD_PROBE_CALIB:
                    case QueuedCMD.CMD_TYPE.CMD_CIRCULAR_MOVE:
                        // A nonzero CMM error stops sending; commands already sent in this call
                        // keep their in-progress state.
                        if (this.m_currCMMERR != 0) {
                            trace(true, "WPC_CMM.WPCMoves.execQueuedCMD", "ERROR:" + this.m_currCMMERR + " - Give up");
                            return;
                        }
                        trace(true, "WPC_CMM.WPCMoves.execQueuedCMD", "send CMD to WPC: TAG=" + objCMD.tag);
                        objCMD.Status = QueuedCMD.CMD_STATUS.CMD_IN_PROGRESS;
                        // The first command into an empty buffer seeds prevWpcTag and sends its
                        // tag to the controller in a command string formatted with the invariant
                        // culture, so cncMoveManagement has a starting tag to compare against.
                        // startSegment readies the probe for it; later commands get startSegment
                        // only when the controller reaches their tag.
                        if (this.nElemInDMEqueue == 0) {
                            this.prevWpcTag = objCMD.wpcTag;
                            trace(true, "WPC_CMM.WPCMoves.execQueuedCMD", "Init prevWpcTag " + this.prevWpcTag);
                            this.wpcSendCmd("M617=" + this.prevWpcTag.ToString("0", CultureInfo.InvariantCulture));
                            this.startSegment(objCMD);
                        }
                        // searchDistMNG has to run before sending. For a probe it rewrites
                        // targetPNT to the extended point the controller must receive, and for
                        // moves it advances m_StartPoint for the next probe.
                        this.searchDistMNG(objCMD);
                        this.sendMoveCMDtoWPC(objCMD);
                        this.nElemInDMEqueue++;
                        trace(true, "WPC_CMM.WPCMoves.execQueuedCMD", "Command in WPC queue: " + this.nElemInDMEqueue);
                        // Returning at the cap leaves the remaining pending commands for a later
                        // call.
                        if (this.nElemInDMEqueue >= MAX_CMD_IN_WPC_QUEUE) {
                            return;
                        }
                        break;
                }
            }
        }
		
        /// <summary>
        /// True when this command is a probe and the previous segment sent was also a probe, as
        /// recorded in m_LastSegment by searchDistMNG.
        /// </summary>
        private bool consecutiveMeasures(QueuedCMD objCMD)
        {
        	// prevent sending two consecutive Measure commands to the CMM optical probe
        	if (objCMD.cmdType == QueuedCMD.CMD_TYPE.CMD_PROBE &&
        	    this.m_LastSegment == QueuedCMD.CMD_TYPE.CMD_PROBE) {
        		return true;
        	} 
			return false;
        }

        /// <summary>
        /// Updates segment bookkeeping for a command about to be sent. Move and circular-move
        /// targets become the new start point. A probe keeps the start point and has its target
        /// pushed past the nominal point by compTargetPoint. Other types, such as calibration
        /// probes, change neither the start point nor m_LastSegment.
        /// </summary>
        private void searchDistMNG(QueuedCMD objCMD)
        {
            switch (objCMD.cmdType)
            {
                case QueuedCMD.CMD_TYPE.CMD_MOVE:
                    m_StartPoint = objCMD.targetPNT;
                    this.m_LastSegment = QueuedCMD.CMD_TYPE.CMD_MOVE;
                    break;
                case QueuedCMD.CMD_TYPE.CMD_CIRCULAR_MOVE:
                    m_StartPoint = objCMD.targetPNT;
                    this.m_LastSegment = QueuedCMD.CMD_TYPE.CMD_CIRCULAR_MOVE;
                    break;
                case QueuedCMD.CMD_TYPE.CMD_PROBE:
                    this.m_LastSegment = QueuedCMD.CMD_TYPE.CMD_PROBE;
                    Vallerix.Cmm.Server.Devices.Interface.tCmcPosition tgtPOS = this.compTargetPoint(objCMD);
                    // The extended point replaces targetPNT on the command itself, so
                    // sendMoveCMDtoWPC and any later reader of targetPNT see the extended point.
                    objCMD.targetPNT = tgtPOS;
                    break;
            }
        }

        /// <summary>
        /// Extends a probe target along the approach direction by objCMD.data. The unit vector runs
        /// from m_StartPoint to targetPNT, and the result is targetPNT plus data times that vector;
        /// only X, Y and Z are set, and R, X2 and Y2 stay zero. Example: start (0,0,0), target
        /// (0,0,-10), data 2 gives direction (0,0,-1) and new target (0,0,-12).
        /// </summary>
        private Vallerix.Cmm.Server.Devices.Interface.tCmcPosition compTargetPoint(QueuedCMD objCMD)
        {          
            double dx, dy, dz, length;
            Vallerix.Cmm.Server.Devices.Interface.tCmcPosition v = default(Vallerix.Cmm.Server.Devices.Interface.tCmcPosition);
            Vallerix.Cmm.Server.Devices.Interface.tCmcPosition newP = new Vallerix.Cmm.Server.Devices.Interface.tCmcPosition() { X = 0, Y = 0, Z = 0, R = 0, X2 = 0, Y2 = 0 };
            
            trace(true, "WPC_CMM.WPCMoves.compTargetPoint", "SearchDist: " + objCMD.data 
                  + " StartPoint: " + this.m_StartPoint.X + " " + this.m_StartPoint.Y + " " + this.m_StartPoint.Z);
            
            //Compute the director vector of the segment between startPoint and targetPoint
            dx = objCMD.targetPNT.X - this.m_StartPoint.X;
            dy = objCMD.targetPNT.Y - this.m_StartPoint.Y;
            dz = objCMD.targetPNT.Z - this.m_StartPoint.Z;

            length = System.Math.Sqrt(dx * dx + dy * dy + dz * dz);
            // When start and target coincide there is no direction; the zero vector avoids
            // dividing by zero and returns the target unchanged in X, Y and Z.
            if (length == 0) {
                v.X = 0;
                v.Y = 0;
                v.Z = 0;
            } else {
                v.X = dx / length;
                v.Y = dy / length;
                v.Z = dz / length;
            }            
            //New target point
            newP.X = objCMD.targetPNT.X + objCMD.data * v.X;
            newP.Y = objCMD.targetPNT.Y + objCMD.data * v.Y;
            newP.Z = objCMD.targetPNT.Z + objCMD.data * v.Z;
            
            trace(true, "WPC_CMM.WPCMoves.compTargetPoint", "ORG: " + objCMD.targetPNT.X + " " + objCMD.targetPNT.Y + " " + objCMD.targetPNT.Z 
                  + " NEW: " + newP.X + " " + newP.Y + " " + newP.Z);
            return newP;
        }
        
        /// <summary>
        /// Builds one move record from the command and pushes it through CmmSendMoves. Val01–Val03
        /// carry the target, MoveID the controller tag that cncMoveManagement later reads back, and
        /// Type the move type. It retries every millisecond until the driver reports the move
        /// accepted; a failed send returns at once, with nothing reported to the caller.
        /// </summary>
        private void sendMove(QueuedCMD objCMD, WPC_MOVE_TYPE moveType)
        {
        	int n = 0;
        	Vallerix.Cmm.Driver.Interface.v400.tMovePoint[] tPoints = new Vallerix.Cmm.Driver.Interface.v400.tMovePoint[1];        	
			
			tPoints[0].Val01 = objCMD.targetPNT.X;
			tPoints[0].Val02 = objCMD.targetPNT.Y;
			tPoints[0].Val03 = objCMD.targetPNT.Z;
			tPoints[0].MoveID = objCMD.wpcTag;
			tPoints[0].Type = (int)moveType;
			// Speed in Val11: during calibration with the optical probe, the calibration speed is
			// used. Otherwise plain and circular positioning use the move speed and measuring
			// moves use the measuring speed, each scaled by its current percentage. Example: a
			// move speed of 200 at 50 percent gives 100.
			if (this.m_CalibInProgress && this.m_OpticalEnabled) {
				tPoints[0].Val11 = m_cmmConf.moveParam.maxCalibSpeed * m_cmmConf.moveParam.currCalibSpeedPercent / 100;
			} else {
				if (moveType == WPC_MOVE_TYPE.WPC_NO_MEASURE || moveType == WPC_MOVE_TYPE.WPC_CIRCULAR_POSITION) {
					tPoints[0].Val11 = m_cmmConf.moveParam.actMovSpeed * m_cmmConf.moveParam.currMovSpeedPercent / 100;
				} else {
					tPoints[0].Val11 = m_cmmConf.moveParam.actMeasSpeed * m_cmmConf.moveParam.currMeasSpeedPercent / 100;
				}				
			}
			// Circular moves also carry their two auxiliary points, in Val05–Val07 and
			// Val08–Val10.
			if (moveType == WPC_MOVE_TYPE.WPC_CIRCULAR_POSITION) {
				tPoints[0].Val05 = objCMD.auxilaryPNT1.X;
                tPoints[0].Val06 = objCMD.auxilaryPNT1.Y;
                tPoints[0].Val07 = objCMD.auxilaryPNT1.Z;
                tPoints[0].Val08 = objCMD.auxilaryPNT2.X;
                tPoints[0].Val09 = objCMD.auxilaryPNT2.Y;
                tPoints[0].Val10 = objCMD.auxilaryPNT2.Z;
			}
			
			//push move into the WPC queue                    
            do {
				if (CmmSendMoves(ref tPoints, ref n) == false) {
					return;
				}
                // An n of zero means nothing was accepted yet, so it waits briefly and tries
                // again; there is no retry limit.
                if (n == 0) {
                    Thread.Sleep(1);
                }
            } while (n <= 0);
        }
        
        
        /// <summary>
        /// Reconciles m_CMDqueue with the controller's reported move tag and moving flag. Nothing
        /// happens while the buffer count is zero, a CMM error is set, or the tag is zero. A
        /// controller error completes the queue up to and including the failing command via
        /// endPathTillErr. A new tag means every command ahead of it has finished: those are
        /// reported, prevWpcTag follows, and the buffer is refilled. Example: prevWpcTag 5 and
        /// reported tag 7 complete the commands tagged 5 and 6, and 7 becomes current.
        /// </summary>
        public void cncMoveManagement(bool isMoving, int moveId)
        {
            if (this.nElemInDMEqueue == 0) {
                return;
            }
            
            if (this.m_currCMMERR != 0) {
                return;
            }
            
            this.currWpcTag = moveId;
            if (this.currWpcTag == 0) {
                return;
            }
            
            if (this.m_currWPCERR != 0) {
                trace(true, "WPC_CMM.WPCMoves.cncMoveManagement", "WPC TAG: " + currWpcTag + "WPC ERROR=" + this.m_currWPCERR);
                this.endPathTillErr(currWpcTag);
                return;
            }
            
            if (this.currWpcTag != this.prevWpcTag) {
                trace(true, "WPC_CMM.WPCMoves.cncMoveManagement", "WPC tag changed: Previous:" + this.prevWpcTag + " Current: " + this.currWpcTag);                
                this.endPathTillCurrTag(currWpcTag);
                this.prevWpcTag = currWpcTag;
                this.execQueuedCMD();
                return;
            }
            
            // The same tag with motion stopped means the current command itself has finished; the
            // same tag while still moving changes nothing.
            if (!isMoving) 
            {
                trace(true, "WPC_CMM.WPCMoves.cncMoveManagement", "Same WPC tag- Last segment completed " + currWpcTag);
                this.endLastMove();
                this.execQueuedCMD();
            }
        }
       
        /// <summary>
        /// Readies the probe before a probe command runs: with optical probing enabled, it switches
        /// the optical probe on if it is off. A failure is only traced, since the command is
        /// already in the controller buffer. Other command types need nothing here.
        /// </summary>
        private void startSegment(QueuedCMD objCMD)
        {
            if (objCMD.cmdType == QueuedCMD.CMD_TYPE.CMD_PROBE) {
            	//rs232 timing optimize:
            	if (m_OpticalEnabled) {
	                if (!this.IsOpticalProbeEnabled()) {
	        	    	if (!this.SetOpticalProbeEnabled(true)) {
		                   trace(true, "WPC_CMM.WPCMoves.execQueuedCMD", "Optical probe could not be enabled for measuring!");
		                   return;
					    }
				    }
            	}
            }
		}

        /// <summary>
        /// Maps a controller tag to the driver tag of the first queued command carrying it; returns
        /// -1 when none matches.
        /// </summary>
        private int getCurrObjTag(int currTag)
        {
            int tag = -1;
            foreach (QueuedCMD objCMD in this.m_CMDqueue)
            {
                if (objCMD.wpcTag == currTag) {
                    tag = objCMD.tag;
                    break;
                }
            }
            return tag;
        }

        /// <summary>
        /// Completes, in queue order, every command ahead of the one whose controller tag equals
        /// currTag. Each is removed by its tag key, taken off the buffer count and reported by
        /// endSegment. The matching command stays queued and gets startSegment, since the
        /// controller has just begun it. If no command carries currTag, every entry is completed.
        /// </summary>
        private void endPathTillCurrTag(int currTag)
        {
            foreach (QueuedCMD objCMD in this.m_CMDqueue)
            {
                if (objCMD.wpcTag == currTag) {
                    this.startSegment(objCMD);
                    break;
                } 
                this.m_CMDqueue.Remove(objCMD.tag.ToString());
                this.nElemInDMEqueue--;
                this.endSegment(objCMD);
            }
        }

        /// <summary>
        /// Handles a controller error. It first finishes all commands ahead of the current tag
        /// through endPathTillCurrTag. It then removes the entry at index 1, the command the error
        /// occurred on after that drain, and reports it with a status mapped from m_currWPCERR.
        /// Only moves, circular moves and probes get a report; any other type is removed without
        /// one.
        /// </summary>
        private void endPathTillErr(int currTag)
        {
            //finish the path till the segment finished (from the WPC queue)
            this.endPathTillCurrTag(this.currWpcTag);

            //end the tag concerned to the error
            QueuedCMD objCMD = (QueuedCMD)this.m_CMDqueue[1];
            this.m_CMDqueue.Remove(objCMD.tag.ToString());
            this.nElemInDMEqueue -= 1;

            switch (objCMD.cmdType)
            {
                case QueuedCMD.CMD_TYPE.CMD_MOVE:
                case QueuedCMD.CMD_TYPE.CMD_CIRCULAR_MOVE:
                    this.m_currCMMERR = this.wpcGetCmmError();
                    Vallerix.Cmm.Server.Devices.Interface.EOM_STATUS eomSTS = this.getEOM_STATUS(this.m_currWPCERR);
                    trace(true, "WPC_CMM.WPCMoves.endPathTillErr", "CMM_ERROR=" + this.m_currCMMERR + " EOM_STATUS=" + eomSTS);
                    this.wpcCncRoutedPoint(objCMD, eomSTS);
                    break;
                case QueuedCMD.CMD_TYPE.CMD_PROBE:
                    this.m_currCMMERR = this.wpcGetCmmError();
                    Vallerix.Cmm.Server.Devices.Interface.MEAS_STATUS probeSTS = this.getMEAS_STATUS(this.m_currWPCERR);
                    trace(true, "WPC_CMM.WPCMoves.endPathTillErr", "CMM_ERROR=" + this.m_currCMMERR + " MEAS_STATUS=" + probeSTS);
                    // A not-ready measure error triggers automatic recovery, and m_currCMMERR is
                    // put back to its previous value before the report, so this error alone
                    // doesn't stop execQueuedCMD or cncMoveManagement on later calls.
                    if (this.m_currCMMERR == Vallerix.Cmm.Server.Devices.Interface.CMM_ERROR.MEASURE_TYPE_NOT_READY) {
                    	this.autoRecoverBadMeasure();
                    	this.m_currCMMERR = this.m_prevCMMERR;
                    }                    
                    this.wpcCncProbedPoint(objCMD, probeSTS);
                    break;
            }
        }

        /// <summary>
        /// Completes the command at index 1 when the controller has stopped on the tag it was
        /// already running. It refreshes m_currCMMERR from the controller and reports a routed or
        /// probed point with a status mapped from m_currWPCERR, which is zero when reached from
        /// cncMoveManagement. An empty queue is left alone.
        /// </summary>
        private void endLastMove()
        {
            if (this.m_CMDqueue.Count < 1) {
                return;
            }
            
            QueuedCMD objCMD = (QueuedCMD)this.m_CMDqueue[1];
            this.m_CMDqueue.Remove(objCMD.tag.ToString());
            this.nElemInDMEqueue--;

            switch (objCMD.cmdType)
            {
                case QueuedCMD.CMD_TYPE.CMD_MOVE:
                case QueuedCMD.CMD_TYPE.CMD_CIRCULAR_MOVE:
                    this.m_currCMMERR = this.wpcGetCmmError();
                    Vallerix.Cmm.Server.Devices.Interface.EOM_STATUS eomSTS = this.getEOM_STATUS(this.m_currWPCERR);
                    trace(true, "WPC_CMM.WPCMoves.endLastMove", "CMM_ERROR=" + this.m_currCMMERR + " EOM_STATUS=" + eomSTS);
                    this.wpcCncRoutedPoint(objCMD, eomSTS);
                    break;
                case QueuedCMD.CMD_TYPE.CMD_PROBE:
                    this.m_currCMMERR = this.wpcGetCmmError();
                    Vallerix.Cmm.Server.Devices.Interface.MEAS_STATUS probeSTS = this.getMEAS_STATUS(this.m_currWPCERR);
                    trace(true, "WPC_CMM.WPCMoves.endLastMove", "CMM_ERROR=" + this.m_currCMMERR + " MEAS_STATUS=" + probeSTS);
                    // Same recovery as on the error path, so a not-ready measure doesn't leave
                    // m_currCMMERR set.
                    if (this.m_currCMMERR == Vallerix.Cmm.Server.Devices.Interface.CMM_ERROR.MEASURE_TYPE_NOT_READY) {
                    	this.autoRecoverBadMeasure();
                    	this.m_currCMMERR = this.m_prevCMMERR;
                    }
                    this.wpcCncProbedPoint(objCMD, probeSTS);
                    break;
            }
        }
        
   		/// <summary>
   		/// Reports a command the controller has moved past as completed with a zero status, without
   		/// reading the CMM error; every command drained by endPathTillCurrTag goes through here.
   		/// Other command types are removed by the caller without a report.
   		/// </summary>
   		private void endSegment(QueuedCMD objCMD)
   		{
             switch (objCMD.cmdType)
            {
                case QueuedCMD.CMD_TYPE.CMD_MOVE:
                case QueuedCMD.CMD_TYPE.CMD_CIRCULAR_MOVE:
                    this.wpcCncRoutedPoint(objCMD, 0);
                    trace(true, "WPC_CMM.WPCMoves.endSegment - CncRoutedPoint", "DRIVER TAG: " + objCMD.tag + "WPC TAG: " + objCMD.wpcTag);
                    break;
                case QueuedCMD.CMD_TYPE.CMD_PROBE:
                    this.wpcCncProbedPoint(objCMD, 0);
                    trace(true, "WPC_CMM.WPCMoves.endSegment - CncProbedPoint", "DRIVER TAG: " + objCMD.tag + "WPC TAG: " + objCMD.wpcTag);
                    break;
            }
   		}
	}
}
