/*
 * Wraps a calibration engine behind ICalibrationServer. Inbound i_ calls are traced and handed to
 * the engine. Callbacks the engine raises pass through private handlers that trace them and
 * re-raise them as this class's public events. The constructor joins the two directions: it stores
 * the engine and three helper objects, subscribes the engine's hooks to the handlers, and binds
 * the merge, Q1 and Meltazo hooks directly to the helpers. Request hooks return a RETURN_CODE and
 * answer COM_NOT_IMPLEMENTED when the host has not subscribed. Vector, matrix and default-matrix
 * requests are computed here from static calibration classes rather than by the engine.
 */
namespace Vallerix.Cmm.Server.Calibration {
  using System;
  using System.Diagnostics;
  using System.Linq;
  using System.Reflection;

  using Vallerix.Cmm.Server.Interface;
  using Vallerix.Cmm.Server.Devices.Interface;
  using Vallerix.Cmm.Server.Calibration;

  /// <summary>
  /// Sits between a host and an ICalibration engine. The host calls the i_ methods and subscribes
  /// to the o_ events. The engine sees this object only through the handlers and helper bindings
  /// set up in the main constructor.
  /// </summary>
  public class CalibrationServer : ICalibrationServer {
    /// <summary>
    /// Read once, when the type is initialised, from the name of the assembly that contains this
    /// class.
    /// </summary>
    public static String source = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name;
    /// <summary>
    /// Also read at type initialisation: the same assembly's version, turned into text by
    /// Version.ToString.
    /// </summary>
    public static String version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();
    public static Int32 baseId = 100000;

    /// <summary>
    /// The engine that receives every forwarded i_ call. It is also the source of every o_ callback
    /// handled below.
    /// </summary>
    private ICalibration m_Calibration;
    /// <summary>
    /// Used only in the main constructor, where its methods are bound to the engine's CalMerge
    /// hooks.
    /// </summary>
    private Vallerix.LaserScanner.Client.ICalMerge m_Calimero;
    /// <summary>
    /// Used only in the main constructor, to bind the engine's Q1 hooks.
    /// </summary>
    private IQ1TraxDLL m_Q1Trax;
    /// <summary>
    /// Used only in the main constructor, to bind the engine's Meltazo hooks.
    /// </summary>
    private IMeltazoDll m_Meltazo;

    /// <summary>
    /// The default constructor builds its own engine, merge, Q1 and Meltazo objects. The second
    /// constructor lets the caller supply only the merge object.
    /// </summary>
    public CalibrationServer()
      : this(new Calibration(), new Vallerix.LaserScanner.Client.CalMerge(), new Q1TraxDLL(), new MeltazoDLL()) {
    }

    /// <summary>
    /// The caller keeps ownership of calimero. Its methods are bound to the engine's merge hooks,
    /// so the engine calls it directly for as long as the engine lives.
    /// </summary>
    public CalibrationServer(Vallerix.LaserScanner.Client.ICalMerge calimero)
      : this(new Calibration(), calimero, new Q1TraxDLL(), new MeltazoDLL()) {
    }

    /// <summary>
    /// Both other constructors chain here. None of the arguments is checked for null, so a null one
    /// makes this constructor throw as soon as it subscribes to it or binds one of its methods.
    /// </summary>
    public CalibrationServer(ICalibration calibration, Vallerix.LaserScanner.Client.ICalMerge calimero, IQ1TraxDLL q1trax, IMeltazoDll meltazo) {
      // The four fields are assigned before any subscription because the binding lines below read
      // m_Calimero, m_Q1Trax and m_Meltazo back out of them.
      this.m_Calibration = calibration;
      this.m_Calimero = calimero;
      this.m_Q1Trax = q1trax;
      this.m_Meltazo = meltazo;

      // Subscribing with += adds to the engine's hooks. If one engine is given to two servers,
      // both are called, and a Func hook returns the value of whichever handler was added last.
      this.m_Calibration.o_Aborted += new Action<CMM_ABORT_STATUS>(this.m_CalibrationDriver_o_Aborted);
      this.m_Calibration.o_Calibrated += new Action<CALIB_RETURN_CODE, tCalibrationResult>(this.m_CalibrationDriver_o_Calibrated);
      this.m_Calibration.o_Qualified += new Action<CALIB_RETURN_CODE, tCalibrationResult>(this.m_CalibrationDriver_o_Qualified);
      this.m_Calibration.o_Validated += new Action<CALIB_RETURN_CODE, tCalibrationResult>(this.m_Calibration_o_Validated);
      this.m_Calibration.o_CalibStatus += new Action<CMM_CALIB_STATUS>(this.m_CalibrationDriver_o_CalibStatus);
      this.m_Calibration.o_Merged += new Action<Int32, CALIB_RETURN_CODE, Driver.Interface.v400.tProbePoint[]>(this.m_CalibrationDriver_o_Merged);
      this.m_Calibration.o_CompensatedPoints += new Action<Int32, CALIB_RETURN_CODE, Driver.Interface.v400.tProbePoint[]>(this.m_CalibrationDriver_o_CompensatedPoints);
      // From here on the hooks are requests. The engine waits for the RETURN_CODE (and any ref
      // output) that the host's subscriber produces through the matching handler.
      this.m_Calibration.o_GoTo += new Func<Int32, tCmcPosition, RETURN_CODE>(this.m_CalibrationDriver_o_GoTo);
      this.m_Calibration.o_GoToOnCircle += new Func<Int32, tCmcPosition, tCmcPosition, tCmcPosition, RETURN_CODE>(this.m_Calibration_o_GoToOnCircle);
      this.m_Calibration.o_PtMeas += new Func<Int32, tCmcPosition, RETURN_CODE>(this.m_CalibrationDriver_o_PtMeas);
      this.m_Calibration.o_SetProp += new Func<String, String, RETURN_CODE>(this.m_Calibration_o_SetProp);
      this.m_Calibration.o_GetProp += new d_GetProp(this.m_Calibration_o_GetProp);
      this.m_Calibration.o_EnableUser += new Func<Boolean, Boolean, RETURN_CODE>(this.m_CalibrationDriver_o_EnableUser);
      this.m_Calibration.o_Probe_GetDesiredDeflection += new d_Probe_GetDesiredDeflection(this.m_Calibration_o_Probe_GetDesiredDeflection);
      this.m_Calibration.o_Probe_SetDesiredDeflection += new Func<Double, RETURN_CODE>(this.m_Calibration_o_Probe_SetDesiredDeflection);
      this.m_Calibration.o_Probe_SetMinimumDeflectionForMeas += new Func<Double, RETURN_CODE>(this.m_Calibration_o_Probe_SetMinimumDeflectionForMeas);
      this.m_Calibration.o_Probe_GetActualDeflection += new d_Probe_GetActualDeflection(this.m_Calibration_o_Probe_GetActualDeflection);
      this.m_Calibration.o_Probe_GetCalibrationMatrix += new d_Probe_GetCalibrationMatrix(this.m_Calibration_o_Probe_GetCalibrationMatrix);
      this.m_Calibration.o_Probe_SetCalibrationMatrix += new Func<Driver.Interface.v400.tMatrix, RETURN_CODE>(this.m_Calibration_o_Probe_SetCalibrationMatrix);
      this.m_Calibration.o_Probe_SetZeroDeflectionProbePointsEnabled += new Func<Boolean, RETURN_CODE>(this.m_Calibration_o_Probe_SetZeroDeflectionProbePointsEnabled);
      this.m_Calibration.o_SetMovesBufferLocked += new Func<Boolean, RETURN_CODE>(this.m_Calibration_o_SetMovesBufferLocked);
      this.m_Calibration.o_HomeProbe += new d_Probe_Home(this.m_Calibration_o_HomeProbe);
      this.m_Calibration.o_SetScanRetractDistance += new Func<double, RETURN_CODE>(this.m_Calibration_o_SetScanRetractDistance);
      this.m_Calibration.o_ScanOnCurve += new Func<Int32, tScanCurve, RETURN_CODE>(this.m_Calibration_o_ScanOnCurve);
      this.m_Calibration.o_ScanOnPoint += new Func<Int32, tCmcPosition, RETURN_CODE>(this.m_Calibration_o_ScanOnPoint);

      // The merge, Q1 and Meltazo hooks are bound straight to the helper objects' methods rather
      // than to handlers of this class. Engine calls on them therefore skip traceIO, and their
      // results go back to the engine unchanged.
      this.m_Calibration.o_CalMerge_ClearData += this.m_Calimero.ClearInputData;
      this.m_Calibration.o_CalMerge_SetData += this.m_Calimero.SetDataSet;
      this.m_Calibration.o_CalMerge_SetMatrix += this.m_Calimero.SetMatrix;
      this.m_Calibration.o_CalMerge_GetMatrix += this.m_Calimero.GetMatrix;
      this.m_Calibration.o_CalMerge_CopyCalMatrixToPreAlignMatrix += this.m_Calimero.CopyCalMatrixToPreAlignMatrix;
      this.m_Calibration.o_CalMerge_DoIndexCalibration += this.m_Calimero.DoIndexCalibration;
      this.m_Calibration.o_CalMerge_DoIndexMerge += this.m_Calimero.DoIndexMergePts;
      this.m_Calibration.o_CalMerge_ErrToString += this.m_Calimero.ErrToString;

      this.m_Calibration.o_Q1_Init += this.m_Q1Trax.Init;
      this.m_Calibration.o_Q1_CalculateMatrix += this.m_Q1Trax.CalculateMatrix;
      this.m_Calibration.o_Q1_GetMatrix += this.m_Q1Trax.GetMatrix;

      this.m_Calibration.o_Meltazo_Optimize += this.m_Meltazo.Optimize;
      this.m_Calibration.o_Meltazo_InitTransformPoint += this.m_Meltazo.InitTransformPoint;
      this.m_Calibration.o_Meltazo_TransformPoint += this.m_Meltazo.TransformPoint;
      this.m_Calibration.o_Meltazo_SetNullOffset += this.m_Meltazo.SetNullOffset;
    }

    #region Methodos ICalibration members

    /// <summary>
    /// Every i_ method that forwards to the engine follows the same pattern: trace, then call
    /// m_Calibration with the same arguments and return its result unchanged.
    /// </summary>
    public void i_Start() {
      this.traceIO("i_Start", "()");
      this.m_Calibration.i_Start();
    }
    public void i_Stop() {
      this.traceIO("i_Stop", "()");
      this.m_Calibration.i_Stop();
    }
    public CALIB_RETURN_CODE i_Calibrate(tCalibrationConfig config, tTool tool, tCmcPosition currpos) {
      // The trace text is built even though traceIO is empty, so config.CalibID is read on every
      // call.
      this.traceIO("i_Calibrate", "CalibID" + config.CalibID);
      return this.m_Calibration.i_Calibrate(config, tool, currpos);
    }
    public CALIB_RETURN_CODE i_Qualify(tCalibrationConfig config, tTool tool, tCmcPosition currpos) {
      this.traceIO("i_Qualify", "CalibID" + config.CalibID);
      return this.m_Calibration.i_Qualify(config, tool, currpos);
    }
    public CALIB_RETURN_CODE i_Validate(tValidationConfig config, tTool tool, tCmcPosition currpos) {
      this.traceIO("i_Validate", "CalibID" + config.CalibID + " Type=" + config.Type);
      return this.m_Calibration.i_Validate(config, tool, currpos);
    }
    public RETURN_CODE i_Abort() {
      this.traceIO("i_Abort", "()");
      return this.m_Calibration.i_Abort();
    }
    public CALIB_RETURN_CODE i_SetTool(tTool tool) {
      this.traceIO("i_SetTool", "()");
      return this.m_Calibration.i_SetTool(tool);
    }
    public CALIB_RETURN_CODE i_GetMatrix(CMM_PROBE_TYPE type, ref Double[,] matrix) {
      this.traceIO("i_GetMatrix", "()");
      return m_Calibration.i_GetMatrix(type, ref matrix);
    }
    public CALIB_RETURN_CODE i_CompensatePoints(Int32 tag, Driver.Interface.v400.tProbePoint[] pts, Boolean measComplete) {
      // Building this text reads pts.Length, so a null pts throws here before the engine sees the
      // call. For tag 5, three points and measComplete true, the text is "TAG=5 CNT=3 CPL=True".
      this.traceIO("i_CompensatePoints", "TAG=" + tag + " CNT=" + pts.Length + " CPL=" + measComplete);
      return m_Calibration.i_CompensatePoints(tag, pts, measComplete);
    }
    public CALIB_RETURN_CODE i_Merge(Int32 tag, Driver.Interface.v400.tProbePoint[] pp, Driver.Interface.v400.tLineScanPoint[] lsp, Boolean measComplete) {
      // Reads both pp.Length and lsp.Length, so either array being null throws before the call is
      // forwarded.
      this.traceIO("i_Merge", "TAG=" + tag + " PPCNT=" + pp.Length + " LSPCNT=" + lsp.Length + " COMPL=" + measComplete);
      return m_Calibration.i_Merge(tag, pp, lsp, measComplete);
    }
    public CALIB_RETURN_CODE i_TransformPoints(Driver.Interface.v400.tProbePoint[] uncompensatedPoints, ref Driver.Interface.v400.tProbePoint[] compensatedPoints) {
      this.traceIO("i_TransformPoints", "()");
      return m_Calibration.i_TransformPoints(uncompensatedPoints, ref compensatedPoints);
    }
    public CALIB_RETURN_CODE i_TransformDeflection(Driver.Interface.v400.tDeflection deflection, ref tCmcPosition correction) {
      this.traceIO("i_TransformDeflection", "()");
      return m_Calibration.i_TransformDeflection(deflection, ref correction);
    }
    /// <summary>
    /// Computed here from TScanningCalibrationOnSphere, not by the engine, so the result does not
    /// depend on the engine's state or current tool.
    /// </summary>
    public CALIB_RETURN_CODE i_TransformVector(tVector inDirection, tProbeMount mount, tAlignment alignment, ref tVector outDirection) {
      this.traceIO("i_TransformVector", "()");
      try {
        // outDirection is assigned only when the calculation returns. If it throws, the caller's
        // value is left as it was.
        outDirection = TScanningCalibrationOnSphere.CalculateTipDirection(inDirection, mount, alignment);
      }
      catch (Exception) {
        // Any exception from the calculation, whatever its cause, is reported as
        // CAL_NOT_INITIALISED and not rethrown.
        return CALIB_RETURN_CODE.CAL_NOT_INITIALISED;
      }
      return CALIB_RETURN_CODE.CAL_SUCCESS;
    }
    public CALIB_RETURN_CODE i_TransformMatrix(CMM_PROBE_TYPE type, tPolynomialCoefficients inMatrix, tProbeMount mount, tAlignment alignment, ref tPolynomialCoefficients outMatrix) {
      this.traceIO("i_TransformMatrix", "()");
      try {
        // The probe type only selects which rotation routine is used. mount and alignment are
        // passed through to it unchanged.
        switch (type) {
          case CMM_PROBE_TYPE.CPT_LASER:
            outMatrix = TLaserCalibrationOnSphere.RotateMatrix(inMatrix, mount, alignment);
            break;
          default:
            // Every type other than CPT_LASER, including values no case names, is rotated with the
            // scanning routine.
            outMatrix = TScanningCalibrationOnSphere.RotateMatrix(inMatrix, mount, alignment);
            break;
        }
      }
      catch (Exception) {
        // As in i_TransformVector, a failure becomes CAL_NOT_INITIALISED and outMatrix keeps the
        // value it came in with.
        return CALIB_RETURN_CODE.CAL_NOT_INITIALISED;
      }
      return CALIB_RETURN_CODE.CAL_SUCCESS;
    }
    /// <summary>
    /// Unlike the two transform methods, this has no try/catch, so an exception from a
    /// GetDefaultMatrix or from the conversion reaches the caller.
    /// </summary>
    public CALIB_RETURN_CODE i_GetDefaultMatrix(CMM_PROBE_TYPE moduleType, ref tPolynomialCoefficients defaultMatrix) {
      this.traceIO("i_GetDefaultMatrix", "()");
      switch (moduleType) {
        case CMM_PROBE_TYPE.CPT40:
          // Non-laser defaults come as rotations and are turned into machine coefficients by
          // SpaceUtils before they are returned.
          defaultMatrix = Vallerix.Math.Geometry.SpaceUtils.ConvertRotationToMachineCoefficients(TSP600CalibrationOnSphere.GetDefaultMatrix());
          return CALIB_RETURN_CODE.CAL_SUCCESS;
        case CMM_PROBE_TYPE.CPT80:
          defaultMatrix = Vallerix.Math.Geometry.SpaceUtils.ConvertRotationToMachineCoefficients(TSP80CalibrationOnSphere.GetDefaultMatrix());
          return CALIB_RETURN_CODE.CAL_SUCCESS;
        // The four CPT25 variants share one branch. moduleType is passed on so the variant itself
        // picks its default.
        case CMM_PROBE_TYPE.CPT25_1:
        case CMM_PROBE_TYPE.CPT25_2:
        case CMM_PROBE_TYPE.CPT25_3:
        case CMM_PROBE_TYPE.CPT25_4:
          defaultMatrix = Vallerix.Math.Geometry.SpaceUtils.ConvertRotationToMachineCoefficients(TSP25CalibrationOnSphere.GetDefaultMatrix(moduleType));
          return CALIB_RETURN_CODE.CAL_SUCCESS;
        case CMM_PROBE_TYPE.CPTTLSPX1:
          defaultMatrix = Vallerix.Math.Geometry.SpaceUtils.ConvertRotationToMachineCoefficients(TLSPX1CalibrationOnSphere.GetDefaultMatrix());
          return CALIB_RETURN_CODE.CAL_SUCCESS;
        case CMM_PROBE_TYPE.CPT_LASER:
          // The laser default is returned as it is, with no SpaceUtils conversion.
          defaultMatrix = TLaserCalibrationOnSphere.GetDefaultMatrix();
          return CALIB_RETURN_CODE.CAL_SUCCESS;
        default:
          // An unlisted probe type leaves defaultMatrix unchanged and reports CAL_NOT_INITIALISED.
          return CALIB_RETURN_CODE.CAL_NOT_INITIALISED;
      }
    }
    public String i_ErrToString(CALIB_RETURN_CODE error) {
      this.traceIO("i_ErrToString", "()");
      return m_Calibration.i_ErrToString(error);
    }
    #endregion

    #region Event handlers to re-route to outbound events of this class

    /// <summary>
    /// Each public event below only stores the host's handlers in a private event. The engine never
    /// calls them directly; it calls the private handler method, which traces and then raises the
    /// private event.
    /// </summary>
    public event Action<CMM_ABORT_STATUS> o_Aborted {
      add {
        this.m_CalibrationDriver_o_AbortedEvent += value;
      }
      remove {
        this.m_CalibrationDriver_o_AbortedEvent -= value;
      }
    }
    private event Action<CMM_ABORT_STATUS> m_CalibrationDriver_o_AbortedEvent;
    /// <summary>
    /// Raised by the engine through the subscription made in the constructor.
    /// </summary>
    private void m_CalibrationDriver_o_Aborted(CMM_ABORT_STATUS status) {
      this.traceIO("o_Aborted", "STS=" + status);
      // With no host subscriber the notification is traced and then dropped. Nothing is queued for
      // a later subscriber.
      if (this.m_CalibrationDriver_o_AbortedEvent != null) {
        m_CalibrationDriver_o_AbortedEvent(status);
      }
    }

    public event Action<CALIB_RETURN_CODE, tCalibrationResult> o_Calibrated {
      add {
        this.m_Calibration_o_CalibratedEvent += value;
      }
      remove {
        this.m_Calibration_o_CalibratedEvent -= value;
      }
    }
    private event Action<CALIB_RETURN_CODE, tCalibrationResult> m_Calibration_o_CalibratedEvent;
    private void m_CalibrationDriver_o_Calibrated(CALIB_RETURN_CODE status, tCalibrationResult result) {
      // result.CalibID is read for the trace, so it links the result back to the CalibID traced by
      // i_Calibrate.
      this.traceIO("o_Calibrated", "RET=" + status + " CalibID=" + result.CalibID);
      if (this.m_Calibration_o_CalibratedEvent != null) {
        m_Calibration_o_CalibratedEvent(status, result);
      }
    }

    public event Action<CALIB_RETURN_CODE, tCalibrationResult> o_Qualified {
      add {
        this.m_Calibration_o_QualifiedEvent += value;
      }
      remove {
        this.m_Calibration_o_QualifiedEvent -= value;
      }
    }
    private event Action<CALIB_RETURN_CODE, tCalibrationResult> m_Calibration_o_QualifiedEvent;
    private void m_CalibrationDriver_o_Qualified(CALIB_RETURN_CODE status, tCalibrationResult result) {
      // Same pattern as o_Calibrated, for results of i_Qualify.
      this.traceIO("o_Qualified", "RET=" + status + " CalibID=" + result.CalibID);
      if (this.m_Calibration_o_QualifiedEvent != null) {
        m_Calibration_o_QualifiedEvent(status, result);
      }
    }

    public event Action<CALIB_RETURN_CODE, tCalibrationResult> o_Validated {
      add {
        this.m_Calibration_o_ValidatedEvent += value;
      }
      remove {
        this.m_Calibration_o_ValidatedEvent -= value;
      }
    }
    private event Action<CALIB_RETURN_CODE, tCalibrationResult> m_Calibration_o_ValidatedEvent;
    private void m_Calibration_o_Validated(CALIB_RETURN_CODE status, tCalibrationResult result) {
      // Same pattern, for results of i_Validate.
      this.traceIO("o_Validated", "RET=" + status + " CalibID=" + result.CalibID);
      if (this.m_Calibration_o_ValidatedEvent != null) {
        m_Calibration_o_ValidatedEvent(status, result);
      }
    }

    public event Action<int, CALIB_RETURN_CODE, Driver.Interface.v400.tProbePoint[]> o_CompensatedPoints {
      add {
        this.o_CompensatedPointsEvent += value;
      }
      remove {
        this.o_CompensatedPointsEvent -= value;
      }
    }
    private event Action<int, CALIB_RETURN_CODE, Driver.Interface.v400.tProbePoint[]> o_CompensatedPointsEvent;
    private void m_CalibrationDriver_o_CompensatedPoints(int tag, CALIB_RETURN_CODE status, Driver.Interface.v400.tProbePoint[] pps) {
      // A null pps is traced as a count of "0" and still forwarded to the host as null.
      this.traceIO("o_CompensatedPoints", "TAG=" + tag + " RET=" + status + " COUNT=" + (pps != null ? pps.Length.ToString() : "0"));
      if (this.o_CompensatedPointsEvent != null) {
        this.o_CompensatedPointsEvent(tag, status, pps);
      }
    }

    public event Action<int, CALIB_RETURN_CODE, Driver.Interface.v400.tProbePoint[]> o_Merged {
      add {
        this.m_CalibrationDriver_o_MergedEvent += value;
      }
      remove {
        this.m_CalibrationDriver_o_MergedEvent -= value;
      }
    }
    private event Action<int, CALIB_RETURN_CODE, Driver.Interface.v400.tProbePoint[]> m_CalibrationDriver_o_MergedEvent;
    private void m_CalibrationDriver_o_Merged(int tag, CALIB_RETURN_CODE status, Driver.Interface.v400.tProbePoint[] pts) {
      // Unlike o_CompensatedPoints, a null array is traced as "NULL". It is forwarded as null
      // either way.
      this.traceIO("o_Merged", "TAG=" + tag + " RET=" + status + " COUNT=" + (pts != null ? pts.Length.ToString() : "NULL"));
      if (this.m_CalibrationDriver_o_MergedEvent != null) {
        this.m_CalibrationDriver_o_MergedEvent(tag, status, pts);
      }
    }

    public event Action<CMM_CALIB_STATUS> o_CalibStatus {
      add {
        this.m_CalibrationDriver_o_CalibStatusEvent += value;
      }
      remove {
        this.m_CalibrationDriver_o_CalibStatusEvent -= value;
      }
    }
    private event Action<CMM_CALIB_STATUS> m_CalibrationDriver_o_CalibStatusEvent;
    /// <summary>
    /// Status changes are passed on one by one, in the order the engine raises them.
    /// </summary>
    private void m_CalibrationDriver_o_CalibStatus(CMM_CALIB_STATUS status) {
      this.traceIO("o_CalibStatus", "STS=" + status);
      if (this.m_CalibrationDriver_o_CalibStatusEvent != null) {
        this.m_CalibrationDriver_o_CalibStatusEvent(status);
      }
    }

    public event Func<int, tCmcPosition, RETURN_CODE> o_GoTo {
      add {
        this.m_CalibrationDriver_o_GoToEvent += value;
      }
      remove {
        this.m_CalibrationDriver_o_GoToEvent -= value;
      }
    }
    private event Func<int, tCmcPosition, RETURN_CODE> m_CalibrationDriver_o_GoToEvent;
    /// <summary>
    /// For tag 7 at position (1, 2, 3) the trace text is "TAG=7 POS=1", tab, "2", tab, "3". Only X,
    /// Y and Z are traced, whatever else tCmcPosition holds.
    /// </summary>
    private RETURN_CODE m_CalibrationDriver_o_GoTo(int tag, tCmcPosition pt) {
      this.traceIO("o_GoTo", "TAG=" + tag + " POS=" + pt.X + "\t" + pt.Y + "\t" + pt.Z);
      // If several handlers are subscribed, all of them run, and the engine gets the return value
      // of the last one added.
      if (this.m_CalibrationDriver_o_GoToEvent != null) {
        return this.m_CalibrationDriver_o_GoToEvent(tag, pt);
      }
      // Without a subscriber the engine is told COM_NOT_IMPLEMENTED, so no move is performed on
      // its behalf.
      return RETURN_CODE.COM_NOT_IMPLEMENTED;
    }

    public event Func<int, tCmcPosition, tCmcPosition, tCmcPosition, RETURN_CODE> o_GoToOnCircle {
      add {
        this.m_Calibration_o_GoToOnCircleEvent += value;
      }
      remove {
        this.m_Calibration_o_GoToOnCircleEvent -= value;
      }
    }
    private event Func<int, tCmcPosition, tCmcPosition, tCmcPosition, RETURN_CODE> m_Calibration_o_GoToOnCircleEvent;
    /// <summary>
    /// targetPosition is traced as the position, circularCenter as the centre and
    /// circularPlaneNormalVector as the normal, in the order the engine passes them.
    /// </summary>
    private RETURN_CODE m_Calibration_o_GoToOnCircle(int tag, tCmcPosition targetPosition, tCmcPosition circularCenter, tCmcPosition circularPlaneNormalVector) {
      this.traceIO("o_GoToOnCircle", "TAG=" + tag + " POS=" + targetPosition.X + "\t" + targetPosition.Y + "\t" + targetPosition.Z + "\tCEN=" + circularCenter.X + "\t" + circularCenter.Y + "\t" + circularCenter.Z + "\tNRM=" + circularPlaneNormalVector.X + "\t" + circularPlaneNormalVector.Y + "\t" + circularPlaneNormalVector.Z);
      if (this.m_Calibration_o_GoToOnCircleEvent != null) {
        // The three positions reach the host in the same order the engine supplied them.
        return this.m_Calibration_o_GoToOnCircleEvent(tag, targetPosition, circularCenter, circularPlaneNormalVector);
      }
      return RETURN_CODE.COM_NOT_IMPLEMENTED;
    }

    public event Func<int, tCmcPosition, RETURN_CODE> o_PtMeas {
      add {
        this.m_CalibrationDriver_o_PtMeasEvent += value;
      }
      remove {
        this.m_CalibrationDriver_o_PtMeasEvent -= value;
      }
    }
    private event Func<int, tCmcPosition, RETURN_CODE> m_CalibrationDriver_o_PtMeasEvent;
    /// <summary>
    /// Traced in the same layout as o_GoTo. Only the hook that is called differs.
    /// </summary>
    private RETURN_CODE m_CalibrationDriver_o_PtMeas(int tag, tCmcPosition pt) {
      this.traceIO("o_PtMeas", "TAG=" + tag + " POS=" + pt.X + "\t" + pt.Y + "\t" + pt.Z);
      if (this.m_CalibrationDriver_o_PtMeasEvent != null) {
        return this.m_CalibrationDriver_o_PtMeasEvent(tag, pt);
      }
      return RETURN_CODE.COM_NOT_IMPLEMENTED;
    }

    public event Func<bool, bool, RETURN_CODE> o_EnableUser {
      add {
        this.m_CalibrationDriver_o_EnableUserEvent += value;
      }
      remove {
        this.m_CalibrationDriver_o_EnableUserEvent -= value;
      }
    }
    private event Func<bool, bool, RETURN_CODE> m_CalibrationDriver_o_EnableUserEvent;
    private RETURN_CODE m_CalibrationDriver_o_EnableUser(bool value, bool force) {
      // Both flags are traced as their Boolean text, for example "True False".
      this.traceIO("o_EnableUser", value + " " + force);
      if (this.m_CalibrationDriver_o_EnableUserEvent != null) {
        return this.m_CalibrationDriver_o_EnableUserEvent(value, force);
      }
      return RETURN_CODE.COM_NOT_IMPLEMENTED;
    }

    public event Func<string, string, RETURN_CODE> o_SetProp {
      add {
        this.m_Calibration_o_SetPropEvent += value;
      }
      remove {
        this.m_Calibration_o_SetPropEvent -= value;
      }
    }
    private event Func<string, string, RETURN_CODE> m_Calibration_o_SetPropEvent;
    private RETURN_CODE m_Calibration_o_SetProp(string name, string value) {
      // Name and value are joined with one space. An empty value therefore leaves a trailing space
      // in the trace.
      this.traceIO("o_SetProp", name + " " + value);
      if (this.m_Calibration_o_SetPropEvent != null) {
        return this.m_Calibration_o_SetPropEvent(name, value);
      }
      return RETURN_CODE.COM_NOT_IMPLEMENTED;
    }

    public event d_GetProp o_GetProp {
      add {
        this.m_Calibration_o_GetPropEvent += value;
      }
      remove {
        this.m_Calibration_o_GetPropEvent -= value;
      }
    }
    private event d_GetProp m_Calibration_o_GetPropEvent;
    /// <summary>
    /// value is passed by ref, so a value the host writes into it reaches the engine. With no
    /// subscriber, value is returned as it came in.
    /// </summary>
    private RETURN_CODE m_Calibration_o_GetProp(string name, ref string value) {
      // Only the name is traced, because value is an output that the host has not written yet at
      // this point.
      this.traceIO("o_GetProp", name);
      if (m_Calibration_o_GetPropEvent != null) {
        return this.m_Calibration_o_GetPropEvent(name, ref value);
      }
      return RETURN_CODE.COM_NOT_IMPLEMENTED;
    }

    public event Func<int, RETURN_CODE> o_SetMode {
      add {
        this.m_Calibration_o_SetModeEvent += value;
      }
      remove {
        this.m_Calibration_o_SetModeEvent -= value;
      }
    }
    private event Func<int, RETURN_CODE> m_Calibration_o_SetModeEvent;
    private RETURN_CODE m_Calibration_o_SetMode(int modeID) {
      this.traceIO("o_SetMode", modeID.ToString());
      if (this.m_Calibration_o_SetModeEvent != null) {
        return this.m_Calibration_o_SetModeEvent(modeID);
      }
      return RETURN_CODE.COM_NOT_IMPLEMENTED;
    }

    public event d_Probe_GetDesiredDeflection o_Probe_GetDesiredDeflection {
      add {
        this.m_Calibration_o_Probe_GetDesiredDeflectionEvent += value;
      }
      remove {
        this.m_Calibration_o_Probe_GetDesiredDeflectionEvent -= value;
      }
    }
    private event d_Probe_GetDesiredDeflection m_Calibration_o_Probe_GetDesiredDeflectionEvent;
    /// <summary>
    /// deflection is passed by ref. Each subscriber sees what earlier ones wrote, and with no
    /// subscriber the engine gets back the value it passed in.
    /// </summary>
    private RETURN_CODE m_Calibration_o_Probe_GetDesiredDeflection(ref double deflection) {
      this.traceIO("o_Probe_GetDesiredDeflection", "()");
      if (m_Calibration_o_Probe_GetDesiredDeflectionEvent != null) {
        return this.m_Calibration_o_Probe_GetDesiredDeflectionEvent(ref deflection);
      }
      return RETURN_CODE.COM_NOT_IMPLEMENTED;
    }

    public event d_Probe_GetActualDeflection o_Probe_GetActualDeflection {
      add {
        this.m_Calibration_o_Probe_GetActualDeflectionEvent += value;
      }
      remove {
        this.m_Calibration_o_Probe_GetActualDeflectionEvent -= value;
      }
    }
    private event d_Probe_GetActualDeflection m_Calibration_o_Probe_GetActualDeflectionEvent;
    /// <summary>
    /// As with the desired deflection, the host writes into the ref argument, and it comes back
    /// unchanged when nobody is subscribed.
    /// </summary>
    private RETURN_CODE m_Calibration_o_Probe_GetActualDeflection(ref Driver.Interface.v400.tDeflection deflection) {
      this.traceIO("o_Probe_GetActualDeflection", "()");
      if (m_Calibration_o_Probe_GetActualDeflectionEvent != null) {
        return this.m_Calibration_o_Probe_GetActualDeflectionEvent(ref deflection);
      }
      return RETURN_CODE.COM_NOT_IMPLEMENTED;
    }

    public event Func<double, RETURN_CODE> o_Probe_SetDesiredDeflection {
      add {
        this.m_Calibration_o_Probe_SetDesiredDeflectionEvent += value;
      }
      remove {
        this.m_Calibration_o_Probe_SetDesiredDeflectionEvent -= value;
      }
    }
    private event Func<double, RETURN_CODE> m_Calibration_o_Probe_SetDesiredDeflectionEvent;
    private RETURN_CODE m_Calibration_o_Probe_SetDesiredDeflection(double deflection) {
      // deflection.ToString() uses the current culture, so the decimal separator in the trace
      // follows the thread's culture.
      this.traceIO("o_Probe_SetDesiredDeflection", deflection.ToString());
      if (this.m_Calibration_o_Probe_SetDesiredDeflectionEvent != null) {
        return this.m_Calibration_o_Probe_SetDesiredDeflectionEvent(deflection);
      }
      return RETURN_CODE.COM_NOT_IMPLEMENTED;
    }

    public event Func<double, RETURN_CODE> o_Probe_SetMinimumDeflectionForMeas {
      add {
        this.m_Calibration_o_Probe_SetMinimumDeflectionForMeasEvent += value;
      }
      remove {
        this.m_Calibration_o_Probe_SetMinimumDeflectionForMeasEvent -= value;
      }
    }
    private event Func<double, RETURN_CODE> m_Calibration_o_Probe_SetMinimumDeflectionForMeasEvent;
    private RETURN_CODE m_Calibration_o_Probe_SetMinimumDeflectionForMeas(double deflection) {
      // Same forwarding as o_Probe_SetDesiredDeflection, for the minimum deflection needed for a
      // measurement.
      this.traceIO("o_Probe_SetMinimumDeflectionForMeas", deflection.ToString());
      if (this.m_Calibration_o_Probe_SetMinimumDeflectionForMeasEvent != null) {
        return this.m_Calibration_o_Probe_SetMinimumDeflectionForMeasEvent(deflection);
      }
      return RETURN_CODE.COM_NOT_IMPLEMENTED;
    }

    public event d_Probe_GetCalibrationMatrix o_Probe_GetCalibrationMatrix {
      add {
        this.m_Calibration_o_Probe_GetCalibrationMatrixEvent += value;
      }
      remove {
        this.m_Calibration_o_Probe_GetCalibrationMatrixEvent -= value;
      }
    }
    private event d_Probe_GetCalibrationMatrix m_Calibration_o_Probe_GetCalibrationMatrixEvent;
    /// <summary>
    /// The host writes the calibration matrix into the ref matrix. The engine keeps its own copy of it unless
    /// a subscriber returns a new one.
    /// </summary>
    private RETURN_CODE m_Calibration_o_Probe_GetCalibrationMatrix(ref Driver.Interface.v400.tMatrix matrix) {
      // Nothing about the matrix is traced here because its contents only exist once the host has
      // filled them in.
      this.traceIO("o_Probe_GetCalibrationMatrix", "()");
      if (m_Calibration_o_Probe_GetCalibrationMatrixEvent != null) {
        return this.m_Calibration_o_Probe_GetCalibrationMatrixEvent(ref matrix);
      }
      return RETURN_CODE.COM_NOT_IMPLEMENTED;
    }

    public event Func<Driver.Interface.v400.tMatrix, RETURN_CODE> o_Probe_SetCalibrationMatrix {
      add {
        this.m_Calibration_o_Probe_SetCalibrationMatrixEvent += value;
      }
      remove {
        this.m_Calibration_o_Probe_SetCalibrationMatrixEvent -= value;
      }
    }
    private event Func<Driver.Interface.v400.tMatrix, RETURN_CODE> m_Calibration_o_Probe_SetCalibrationMatrixEvent;
    private RETURN_CODE m_Calibration_o_Probe_SetCalibrationMatrix(Driver.Interface.v400.tMatrix matrix) {
      // The nine elements are traced row by row, X1 to Z3, separated by tabs.
      this.traceIO("o_Probe_SetCalibrationMatrix", String.Concat(matrix.X1, "\t", matrix.X2, "\t", matrix.X3, "\t", matrix.Y1, "\t", matrix.Y2, "\t", matrix.Y3, "\t", matrix.Z1, "\t", matrix.Z2, "\t", matrix.Z3));

      if (this.m_Calibration_o_Probe_SetCalibrationMatrixEvent != null) {
        return this.m_Calibration_o_Probe_SetCalibrationMatrixEvent(matrix);
      }
      return RETURN_CODE.COM_NOT_IMPLEMENTED;
    }

    public event Func<bool, RETURN_CODE> o_Probe_SetZeroDeflectionProbePointsEnabled {
      add {
        this.m_Calibration_o_Probe_SetZeroDeflectionProbePointsEnabledEvent += value;
      }
      remove {
        this.m_Calibration_o_Probe_SetZeroDeflectionProbePointsEnabledEvent -= value;
      }
    }
    private event Func<bool, RETURN_CODE> m_Calibration_o_Probe_SetZeroDeflectionProbePointsEnabledEvent;
    private RETURN_CODE m_Calibration_o_Probe_SetZeroDeflectionProbePointsEnabled(bool value) {
      // The flag is traced as "True" or "False" and forwarded unchanged.
      this.traceIO("o_Probe_SetZeroDeflectionProbePointsEnabled", value.ToString());
      if (this.m_Calibration_o_Probe_SetZeroDeflectionProbePointsEnabledEvent != null) {
        return this.m_Calibration_o_Probe_SetZeroDeflectionProbePointsEnabledEvent(value);
      }
      return RETURN_CODE.COM_NOT_IMPLEMENTED;
    }

    public event Func<bool, RETURN_CODE> o_SetMovesBufferLocked {
      add {
        this.m_Calibration_o_SetMovesBufferLockedEvent += value;
      }
      remove {
        this.m_Calibration_o_SetMovesBufferLockedEvent -= value;
      }
    }
    private event Func<bool, RETURN_CODE> m_Calibration_o_SetMovesBufferLockedEvent;
    private RETURN_CODE m_Calibration_o_SetMovesBufferLocked(bool value) {
      // Same pattern as the other Boolean request hooks. The host's return code goes straight back
      // to the engine.
      this.traceIO("o_SetMovesBufferLocked", value.ToString());
      if (this.m_Calibration_o_SetMovesBufferLockedEvent != null) {
        return this.m_Calibration_o_SetMovesBufferLockedEvent(value);
      }
      return RETURN_CODE.COM_NOT_IMPLEMENTED;
    }

    public event d_Probe_Home o_HomeProbe {
      add {
        this.m_Calibration_o_HomeProbeEvent += value;
      }
      remove {
        this.m_Calibration_o_HomeProbeEvent -= value;
      }
    }
    private event d_Probe_Home m_Calibration_o_HomeProbeEvent;
    /// <summary>
    /// homeOffset is passed by ref, so whatever the host writes into it reaches the engine. With no
    /// subscriber it returns unchanged.
    /// </summary>
    private RETURN_CODE m_Calibration_o_HomeProbe(ref Driver.Interface.v400.tDeflection homeOffset) {
      this.traceIO("o_HomeProbe", "()");
      if (m_Calibration_o_HomeProbeEvent != null) {
        return this.m_Calibration_o_HomeProbeEvent(ref homeOffset);
      }
      return RETURN_CODE.COM_NOT_IMPLEMENTED;
    }

    public event Func<double, RETURN_CODE> o_SetScanRetractDistance {
      add {
        this.m_Calibration_o_SetScanRetractDistanceEvent += value;
      }
      remove {
        this.m_Calibration_o_SetScanRetractDistanceEvent -= value;
      }
    }
    private event Func<double, RETURN_CODE> m_Calibration_o_SetScanRetractDistanceEvent;
    private RETURN_CODE m_Calibration_o_SetScanRetractDistance(double distance) {
      // The distance is traced with the current culture's number format, as in the deflection
      // setters.
      this.traceIO("o_SetScanRetractDistance", distance.ToString());
      if (this.m_Calibration_o_SetScanRetractDistanceEvent != null) {
        return this.m_Calibration_o_SetScanRetractDistanceEvent(distance);
      }
      return RETURN_CODE.COM_NOT_IMPLEMENTED;
    }

    public event Func<Int32, tScanCurve, RETURN_CODE> o_ScanOnCurve {
      add {
        this.m_Calibration_o_ScanOnCurveEvent += value;
      }
      remove {
        this.m_Calibration_o_ScanOnCurveEvent -= value;
      }
    }
    private event Func<Int32, tScanCurve, RETURN_CODE> m_Calibration_o_ScanOnCurveEvent;
    /// <summary>
    /// scanData.pointPath must not be null, because the foreach reads it before the call is forwarded.
    /// The trace text puts one line per curve point after a "#tag=" header. For example, with two
    /// points it holds three lines.
    /// </summary>
    private RETURN_CODE m_Calibration_o_ScanOnCurve(int tag, tScanCurve scanData) {
      // With an empty pointPath the trace holds only the header line, and the call is still
      // forwarded.
      string message = "#tag=" + tag.ToString() + "\n";
      // Each point adds one line to the string by concatenation, so building the text grows with
      // the number of points.
      foreach (tScanCurvePoint scp in scanData.pointPath) {
        message += scp.point.X + "\t" + scp.point.Y + "\t" + scp.point.Z + "\n";
      }
      this.traceIO("o_ScanOnCurve", message);
      if (this.m_Calibration_o_ScanOnCurveEvent != null) {
        // scanData is forwarded exactly as received. The loop above only reads it for the trace.
        return this.m_Calibration_o_ScanOnCurveEvent(tag, scanData);
      }
      return RETURN_CODE.COM_NOT_IMPLEMENTED;
    }

    public event Func<Int32, tCmcPosition, RETURN_CODE> o_ScanOnPoint {
      add {
        this.m_Calibration_o_ScanOnPointEvent += value;
      }
      remove {
        this.m_Calibration_o_ScanOnPointEvent -= value;
      }
    }
    private event Func<Int32, tCmcPosition, RETURN_CODE> m_Calibration_o_ScanOnPointEvent;
    private RETURN_CODE m_Calibration_o_ScanOnPoint(int tag, tCmcPosition targetPosition) {
      // Traced like o_GoTo, apart from the lowercase labels, then forwarded with the same fallback
      // to COM_NOT_IMPLEMENTED.
      this.traceIO("o_ScanOnPoint", "tag=" + tag + " targetPos=" + targetPosition.X + "\t" + targetPosition.Y + "\t" + targetPosition.Z);
      if (this.m_Calibration_o_ScanOnPointEvent != null) {
        return this.m_Calibration_o_ScanOnPointEvent(tag, targetPosition);
      }
      return RETURN_CODE.COM_NOT_IMPLEMENTED;
    }

    #endregion

    /// <summary>
    /// Trace procedure calls. Currently does nothing.
    /// </summary>
    /// <param name="method">Method name string</param>
    /// <param name="message">Parameters</param>
    private void traceIO(String method, String message) {
    }
  }
}
