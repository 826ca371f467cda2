/*
 * Locates a reference calibration sphere by probing it, then derives either the sphere's position
 * (calibrate) or the tool's offset (qualify), plus a tip radius, from the fitted sphere. Calibrate
 * and Qualify both go through CalibrateQualify, which builds fresh sphere data from the tool and
 * Calibre and passes its learned-sphere slot by reference to LocateSphere. LocateSphere takes four
 * quick touches and fits a rough sphere. It then generates a touch path around that sphere and
 * fits again from the scanned points alone. All motion and probing go through the caller's
 * delegates and Process.Executor, and GetShortestPath reads CalibrationData, which only
 * CalibrateQualify sets.
 */
using Vallerix.Cmm.Server.Devices.Interface;
using Vallerix.Math.Geometry;
using Vallerix.Math.Geometry.PathPlanning;
using Vallerix.Collections;
using System;
using System.Collections.Generic;
using System.Threading;


namespace Vallerix.Cmm.Server.Calibration {

  public class TCustomCalibrationOnSphere : ICalibrationOnSphere {

    /// <summary>
    /// Clearance for approach moves; each touch in LocateSphere aims 1.5 times this far along the
    /// probe direction, so the default 4 gives 6.
    /// </summary>
    protected double FApproachDistance = 4d;

    /// <summary>
    /// Must be assigned before Calibrate or Qualify, because LocateSphere reads its diameter,
    /// strategy and avoidance zone; Calibrate also overwrites its centre.
    /// </summary>
    protected TCalibreSphere FCalibre;
    public TCalibreSphere Calibre {
      get {
        return this.FCalibre;
      }
      set {
        this.FCalibre = value;
      }
    }

    public double ApproachDistance {
      get {
        return this.FApproachDistance;
      }
      set {
        this.FApproachDistance = value;
      }
    }


    /// <summary>
    /// MaxChordalError sets the chord tolerance both for GetShortestPath's circular moves and for
    /// the sphere touch path.
    /// </summary>
    protected const double MaxChordalError         = 0.05d;
    protected const double MaxChordalErrorScanning = 0.025d;
    protected const double MaxChordalErrorClearance= 0.05d;

    /// <summary>
    /// Per-run state, replaced at the start of every CalibrateQualify; holds the learned sphere and
    /// the resulting tool.
    /// </summary>
    protected TCalibrationSphereData CalibrationData;

    /// <summary>
    /// Builds a new TShortestPath on every read, so changes to ApproachDistance or the learned
    /// sphere show up on the next access.
    /// </summary>
    protected TShortestPath ShortestPath { get { return this.GetShortestPath(); } }

    /// <summary>
    /// Constructor for ShortestPath.
    /// </summary>
    protected TShortestPath GetShortestPath() {
      // Clearance equals ApproachDistance, and circular moves run counter-clockwise on the side
      // from which the learned sphere was touched.
      TShortestPath result = new TShortestPath();
      result.ClearanceDistance = this.ApproachDistance;
      result.CircularSetting   = TCircularSetting.Empty();
      result.CircularSetting.TouchSide       = this.CalibrationData.LearnedSphere.Geometric.Side;
      result.CircularSetting.MovingWay       = TMovingWay.mwCounterClockWise;
      result.CircularSetting.MaxChordalError = MaxChordalError;
      return result;
    }


    #region locate sphere procedure START ################################################################################################################

    /**
     * <summary>
     * Sphere locating procedure.
     * Four touchs; start at the current position and do three single touchs (clearance before) around the first point.
     * Then the approximated sphere is touched along a generated path and calculated.
     * </summary>
     */
    private CALIB_RETURN_CODE LocateSphere(ref TLocateSphereResult result, TCalibrationTool tool, tCmcPosition currentPosition, double approachDistance, Func<int, tCmcPosition, RETURN_CODE> o_GoTo, Func<int, tCmcPosition, RETURN_CODE> o_PtMeas, Func<bool, RETURN_CODE> o_SetMovesBufferLocked, Func<bool, bool, RETURN_CODE> o_EnableUser, ref Queue<TactileData> dataQ, CancellationToken ct, bool backOnTop = true) {
		
      // All four delegates are required; the check returns before any mode change or motion.
      if((o_EnableUser==null)||(o_GoTo==null)||(o_PtMeas==null)||(o_SetMovesBufferLocked==null)) {
        Calibration.trace(true, "TCustomCalibrationOnSphere.LocateSphere", "problem in event setup!");
        return CALIB_RETURN_CODE.cDeviceInstructionMissingError;
      }

      RETURN_CODE returnValue;
      double h;
      TGeometricSphereResult sphereResult;
      bool NoSkirting;
      TLocation P, c;
      TDirection n;
      TRotation R, R120;
      TSphereGeneratorMode generatorMode;
      TTheoreticalPointArray TheorPointList;

      TMeasuredPointList PointList;
      TMeasuredPointList PointListScanCircle = new TMeasuredPointList();

      // Side-touch offset: a 25 mm sphere gives h = 5, while a 3 mm sphere gives 0.6, which is
      // raised to the 1 mm minimum.
      h      = this.Calibre.Sphere.Diameter  * 0.2; // * 20%
      h      = SpaceUtils.max(h, 1d); // min h = 1 mm

      TTouchSide touch;


      // Touch targets and the generated path in this method use a tool with zero tip radius.
      TCalibrationTool workingTool = tool;
      workingTool.TipRadius = 0d;


      PointList = new TMeasuredPointList();

      try {
        
        //##########################################################
        // 1st step
        //
        // 0. change to CNC mode
        //##########################################################
        returnValue = o_EnableUser(false, true);
        if (returnValue != RETURN_CODE.cOK) {
          Calibration.trace(true, "TCustomCalibrationOnSphere.LocateSphere", "could not change to CNC mode!");
          return CALIB_RETURN_CODE.cCALIBCalibrateCouldNotChangeMode;
        }

        //##########################################################
        // 1st step
        //
        // 1. move and touch
        //##########################################################
        c.x = currentPosition.X;
        c.y = currentPosition.Y;
        c.z = currentPosition.Z;

        // First touch: from the current position, target a point 1.5 × approachDistance further
        // along the probe direction.
        c = c.Move(workingTool.PrimaryDirection, 1.5d * approachDistance);

        TLocation ptLoc = TLocation.Empty(); TDirection ptDir = TDirection.Empty();
        returnValue = Process.Executor.MeasurePoint(c, ref ptLoc, ref ptDir, o_PtMeas, ref dataQ, ct);
        if (returnValue != RETURN_CODE.cOK) {
          return CALIB_RETURN_CODE.cCALIBCalibrateTouchFailed;
        }
        PointList.Add(ptLoc, ptDir);

        // P anchors the three side touches, which start from P offset by h along n and then along
        // n rotated 120° and 240° about the probe direction.
        P = PointList[0].Location;
        R = new TRotation(workingTool.PrimaryDirection, 120d);
        R120 = R;

        n = workingTool.PrimaryDirection.Normal();

        c = P.Move(n, h);
        // Each side touch is preceded by a clearance move to its start point and then aims 1.5 ×
        // approachDistance along the probe direction.
        returnValue = Process.Executor.AddClearance(c, workingTool.PrimaryDirection, approachDistance, o_GoTo);
        if (returnValue != RETURN_CODE.cOK) {
          return CALIB_RETURN_CODE.cCALIBCalibrateMoveFailed;
        }

        returnValue = Process.Executor.MeasurePoint(c.Move(workingTool.PrimaryDirection, 1.5d * approachDistance), ref ptLoc, ref ptDir, o_PtMeas, ref dataQ, ct);
        if (returnValue != RETURN_CODE.cOK) {
          return CALIB_RETURN_CODE.cCALIBCalibrateTouchFailed;
        }
        PointList.Add(ptLoc, ptDir);

        n = R120.Rotate(n);

        c = P.Move(n, h);
        returnValue = Process.Executor.AddClearance(c, workingTool.PrimaryDirection, approachDistance, o_GoTo);
        if (returnValue != RETURN_CODE.cOK) {
          return CALIB_RETURN_CODE.cCALIBCalibrateMoveFailed;
        }

        returnValue = Process.Executor.MeasurePoint(c.Move(workingTool.PrimaryDirection, 1.5d * approachDistance), ref ptLoc, ref ptDir, o_PtMeas, ref dataQ, ct);
        if (returnValue != RETURN_CODE.cOK) {
          return CALIB_RETURN_CODE.cCALIBCalibrateTouchFailed;
        }
        PointList.Add(ptLoc, ptDir);

        n = R120.Rotate(n);

        c = P.Move(n, h);
        returnValue = Process.Executor.AddClearance(c, workingTool.PrimaryDirection, approachDistance, o_GoTo);
        if (returnValue != RETURN_CODE.cOK) {
          return CALIB_RETURN_CODE.cCALIBCalibrateMoveFailed;
        }

        returnValue = Process.Executor.MeasurePoint(c.Move(workingTool.PrimaryDirection, 1.5d * approachDistance), ref ptLoc, ref ptDir, o_PtMeas, ref dataQ, ct);
        if (returnValue != RETURN_CODE.cOK) {
          return CALIB_RETURN_CODE.cCALIBCalibrateTouchFailed;
        }
        PointList.Add(ptLoc, ptDir);


        // A sphere needs at least four points, so fewer stops the procedure before fitting.
        if (PointList.Count < 4) {
          Calibration.trace(true, "TCustomCalibrationOnSphere.LocateSphere", "not enough points to calculate sphere!");
          return CALIB_RETURN_CODE.cCALIBCalibrateNoCalibrationStarted;
        }

        // This rough fit only seeds the path generator and decides the touch side; the returned
        // sphere comes from the second fit.
        sphereResult = Geometrics.CalculateSphere(PointList.ToArray());


        //##########################################################
        // 2nd step
        //
        // 2. create pathgenerator parameter
        // 3. calculate sphere path
        // 4. move along path
        //##########################################################
        generatorMode = TSphereGeneratorMode.Empty();
        generatorMode.Limit.LowerDegree = (short)this.CalibrationData.LowerDegreeLimit;

        // In the avoid state the path starts rotated about Align.Z by AvoidanceZone − 45° and its
        // arc shrinks by twice the zone; a zone of 30 gives a −15° start and a 300° arc.
        if (!this.CalibrationData.States.In(TCalibrationState.csAvoidSteam))
          generatorMode.StartDirection        = CalibrationData.Align.X;
        else
          generatorMode.StartDirection = new TRotation(CalibrationData.Align.Z, this.FCalibre.AvoidanceZone - 45d).Rotate(CalibrationData.Align.X);

        NoSkirting = this.CalibrationData.States.In(TCalibrationState.csAvoidSteam);
        generatorMode.UpperPointDirection   = CalibrationData.Align.Z;
        generatorMode.ClearanceDistance     = approachDistance;
        generatorMode.CircularSetting.MaxChordalError = MaxChordalError;
        // The end direction is left empty only when backOnTop is false and skirting is allowed;
        // otherwise the path ends toward Align.Z.
        if ((!backOnTop) && (!NoSkirting))
          generatorMode.EndDirection          = TDirection.Empty();
        else 
          generatorMode.EndDirection          = CalibrationData.Align.Z;

        // If the direction from the rough centre to the first touched point opposes the probe
        // direction, the probe met the sphere from outside; otherwise the touch side is inside.
        if (TDirection.IsOpposite(new TDirection((TTern)sphereResult.GeometricResult.Center, (TTern)PointList[0].Location), workingTool.PrimaryDirection))
          touch = TTouchSide.tsOutside;
        else
          touch = TTouchSide.tsInside;

        generatorMode.CircularSetting.TouchSide = touch;
        generatorMode.Sections             = this.Calibre.Strategy.Section;
        if (!this.CalibrationData.States.In(TCalibrationState.csAvoidSteam))
          generatorMode.CircularSetting.Angle = 360d;
        else
          generatorMode.CircularSetting.Angle = 360d - this.FCalibre.AvoidanceZone*2d;

        // Generates the complete theoretical touch path around the rough sphere with the settings
        // above.
        TheorPointList = TSpherePointsFactory.Generate(sphereResult.GeometricResult, generatorMode, workingTool, TPathKind.pkComplete);

        // Clearing here makes the final fit use only the scanned points, not the four locating
        // touches.
        PointList.Clear();

        //##########################################################
        // 3rd step
        //
        // 5. execute touch path
        //##########################################################
        returnValue = Process.Executor.ExecuteTouchPath(TheorPointList, ApproachDistance, o_GoTo, o_PtMeas, o_EnableUser, o_SetMovesBufferLocked, ref dataQ, ref PointListScanCircle, ct);
        // Scanned points are appended before the return code is checked; a failed path still
        // returns TouchFailed, and too few points stop the fit.
        PointList.AddRange(PointListScanCircle);
        if (returnValue != RETURN_CODE.cOK) {
          return CALIB_RETURN_CODE.cCALIBCalibrateTouchFailed;
        } else if (PointList.Count < 4) {
          Calibration.trace(true, "TCustomCalibrationOnSphere.LocateSphere", "not enough points to calculate sphere!");
          return CALIB_RETURN_CODE.cCALIBCalibrateNoCalibrationStarted;
        }


        //##########################################################
        // 4th step
        //
        // 6. calculate
        //##########################################################
        sphereResult = Geometrics.CalculateSphere(PointList.ToArray());
        // The caller's result is written only after a successful final fit; every earlier return
        // leaves it as this method found it.
        result.Geometric.Sphere = sphereResult.GeometricResult;
        result.Geometric.Side   = touch;
        result.FormError        = sphereResult.FormError;
        result.SigmaValue       = sphereResult.SigmaValue;
      } catch (Exception e) {
        // Any exception from motion, probing or fitting is traced and reported as no successful
        // touch.
        Calibration.trace(true, "CalibrationOnSphere.LocateSphere", e.ToString());
        return CALIB_RETURN_CODE.cCALIBCalibrateNoSuccessfulTouch;
      } finally {

        // Runs on every exit, including the early returns inside the try block.
        PointList.Clear();

      }

      // CalibrateQualify treats only this code as success.
      return CALIB_RETURN_CODE.cCALIBCalibrateSphereApproximated;
    }
    #endregion locate sphere procedure END ################################################################################################################




    /// <summary>
    /// Calibrate mode: the calibre's centre is recomputed from the measured sphere.
    /// </summary>
    public virtual CALIB_RETURN_CODE Calibrate(ref CalibrationResult result, TCalibrationTool tool, tCmcPosition currpos, Func<int, tCmcPosition, RETURN_CODE> o_GoTo, Func<int, tCmcPosition, RETURN_CODE> o_PtMeas, Func<bool, RETURN_CODE> o_SetMovesBufferLocked, Func<bool, bool, RETURN_CODE> o_EnableUser, ref Queue<TactileData> dataQ, CancellationToken ct) {
      return this.CalibrateQualify(false, ref result, tool, currpos, o_GoTo, o_PtMeas, o_SetMovesBufferLocked, o_EnableUser, ref dataQ, ct);
    }

    /// <summary>
    /// Qualify mode: the calibre's centre is kept and the tool offset is derived instead.
    /// </summary>
    public virtual CALIB_RETURN_CODE Qualify(ref CalibrationResult result, TCalibrationTool tool, tCmcPosition currpos, Func<int, tCmcPosition, RETURN_CODE> o_GoTo, Func<int, tCmcPosition, RETURN_CODE> o_PtMeas, Func<bool, RETURN_CODE> o_SetMovesBufferLocked, Func<bool, bool, RETURN_CODE> o_EnableUser, ref Queue<TactileData> dataQ, CancellationToken ct) {
      return this.CalibrateQualify(true, ref result, tool, currpos, o_GoTo, o_PtMeas, o_SetMovesBufferLocked, o_EnableUser, ref dataQ, ct);
    }

    private CALIB_RETURN_CODE CalibrateQualify(bool qualify, ref CalibrationResult result, TCalibrationTool tool, tCmcPosition currpos, Func<int, tCmcPosition, RETURN_CODE> o_GoTo, Func<int, tCmcPosition, RETURN_CODE> o_PtMeas, Func<bool, RETURN_CODE> o_SetMovesBufferLocked, Func<bool, bool, RETURN_CODE> o_EnableUser, ref Queue<TactileData> dataQ, CancellationToken ct) {
      CALIB_RETURN_CODE returnValue;

      // Fresh data for each run; LocateSphere fills its LearnedSphere by reference.
      this.CalibrationData = new TCalibrationSphereData(tool, this.Calibre);

      returnValue = this.LocateSphere(ref this.CalibrationData.LearnedSphere, tool, currpos, this.ApproachDistance, o_GoTo, o_PtMeas, o_SetMovesBufferLocked, o_EnableUser, ref dataQ, ct);
      // Any other code from LocateSphere, including failures, is passed through unchanged.
      if (returnValue != CALIB_RETURN_CODE.cCALIBCalibrateSphereApproximated) {
        Calibration.trace(true, "CalibrationOnSphere.Calibrate", "LocateSphere returned RET=" + returnValue.ToString());
        return returnValue;
      }

      if (!qualify) {
        // Calibration moves the calibre centre to the learned centre plus the tool offset held in
        // CalibrationData.
        this.FCalibre.Sphere.Center    = this.CalibrationData.LearnedSphere.Geometric.Sphere.Center + this.CalibrationData.Tool.Offset;
      }

      result.Calibre.Position       = this.FCalibre.Sphere.Center;
      result.Calibre.Dimension      = this.FCalibre.Sphere.Diameter;
      result.Calibre.SigmaValue     = this.CalibrationData.LearnedSphere.SigmaValue;
      result.Calibre.FormError      = this.CalibrationData.LearnedSphere.FormError;
      result.Tool = tool;
      // Tip radius is the learned radius minus the calibre radius; a learned radius of 13.5 on a
      // 12.5 calibre gives 1.0.
      result.Tool.TipRadius = this.CalibrationData.LearnedSphere.Geometric.Sphere.Radius - this.FCalibre.Sphere.Radius;
      if (qualify) {
        // Qualification gives the offset as learned centre minus calibre centre, the reverse of
        // the calibrate-mode formula.
        result.Tool.Offset = this.CalibrationData.LearnedSphere.Geometric.Sphere.Center - this.FCalibre.Sphere.Center;
      }

      // Keeps the resulting tool in the run's data alongside the learned sphere.
      this.CalibrationData.Tool = result.Tool;


      return CALIB_RETURN_CODE.cCALIBCalibrateDone;
    }

  }
}
