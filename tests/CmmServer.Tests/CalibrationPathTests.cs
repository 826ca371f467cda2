/*
 * Covers three pieces of the measurement path. The circle generator must place touch points and
 * their approach directions in machine coordinates. Step-gauge face positions must be scaled by
 * thermal expansion. The touch-path executor must give back the moves lock and user control when a
 * move fails.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Threading;
using Vallerix.Cmm.Server.Calibration;
using Vallerix.Cmm.Server.Devices.Interface;
using Vallerix.Cmm.Server.ISO10360Test;
using Vallerix.Cmm.Server.Process;
using Vallerix.Collections;
using Vallerix.Math.Geometry;
using Vallerix.Math.Geometry.PathPlanning;
using Xunit;

// The calibration's touch paths are built in the feature's own frame and turned into machine
// coordinates (TRotation / TRotoTranslation).
public class CalibrationPathTests
{
    [Fact]
    public void CirclePathTouchesAroundTheCentreInMachineCoordinates()
    {
        // A diameter of 20 gives a radius of 10. With a tip radius of 1 touching from outside, the
        // probe centre touches 11 mm from the circle's centre.
        var circle = new TGeometricCircle { Center = new TLocation(100, 50, 20), Normal = new TDirection(0, 0, 1), Diameter = 20 };
        var mode = TCircleGeneratorMode.Empty();
        // The same start and end direction make the path a full turn, which here gives four
        // touches.
        mode.StartDirection = new TDirection(1, 0, 0);
        mode.EndDirection = new TDirection(1, 0, 0);
        mode.ClearanceDistance = 2;
        mode.CircularSetting.TouchSide = TTouchSide.tsOutside;
        var tool = TCalibrationTool.Empty();
        tool.TipRadius = 1;

        var path = TCirclePointsFactory.Generate(circle, mode, tool);
        // Only the pre-touch points carry touch locations and directions.
        var touches = path.Where(p => p.kind == TPointKind.pkPreTouch).ToList();

        Assert.Equal(4, touches.Count);
        // The first touch lies along the start direction: 100 + 11 = 111 in x, with y staying at
        // the centre's 50.
        Assert.Equal(111, touches[0].Location.x, 6);
        Assert.Equal(50, touches[0].Location.y, 6);
        foreach (var p in touches)
        {
            double dx = p.Location.x - 100, dy = p.Location.y - 50;
            Assert.Equal(11, Math.Sqrt(dx * dx + dy * dy), 6);
            Assert.Equal(20, p.Location.z, 6);
            // the touch direction points at the centre
            Assert.Equal(-dx / 11, p.Direction.i, 6);
            Assert.Equal(-dy / 11, p.Direction.j, 6);
        }
        // Besides touches, the path holds plain positioning points.
        Assert.Contains(path, p => p.kind == TPointKind.pkPos);
    }

    [Fact]
    public void StepGaugePositionsGrowByTheExpansionInPartsPerMillion()
    {
        // rail 1000, blocks 20 with gaps 30: faces every 50 mm, the last at 950; steel at 25 degrees
        var gauge = new StepGauge(1000, 10, 20, 30, null) { Temperature = 25, TempCoef = 11.5 };
        List<Tuple<int, double>> uni = null, bi = null;

        // 5 is the temperature difference that enters the expansion factor in the expected values.
        gauge.GetMeasurementPositions(5, ref uni, ref bi);

        // The last unidirectional face at 950 grows by 11.5 · 5 ppm = 57.5 ppm, giving 950.054625.
        Assert.Equal(950 * (1 + 11.5 * 5 / 1e6), uni.Last().Item2, 9);
        // The last bidirectional position sits one block width (20) past the last face, at 970,
        // and scales by the same factor.
        Assert.Equal(970 * (1 + 11.5 * 5 / 1e6), bi.Last().Item2, 9);
    }

    [Fact]
    public void FailedMoveOfATouchPathUnlocksTheMovesBufferAndGivesTheMachineBack()
    {
        var path = new TTheoreticalPointArray();
        path.Add(new TTheoreticalPoint(TPointKind.pkPos, new TLocation(0, 0, 10), new TDirection(0, 0, -1)));
        bool locked = false, user = false;
        var dataQ = new Queue<TactileData>();
        var basket = new TMeasuredPointList();

        // The first delegate fails with RET_CALL_FAILED and the second succeeds. The user lambda
        // records the value it is set to, and the lock lambda records its own.
        RETURN_CODE rc = Executor.ExecuteTouchPath(path, 2, (tag, p) => RETURN_CODE.RET_CALL_FAILED, (tag, p) => RETURN_CODE.RET_SUCCESS,
            (value, force) => { user = value; return RETURN_CODE.RET_SUCCESS; }, value => { locked = value; return RETURN_CODE.RET_SUCCESS; },
            ref dataQ, ref basket, CancellationToken.None);

        // The failing move's return code is passed through unchanged.
        Assert.Equal(RETURN_CODE.RET_CALL_FAILED, rc);
        // After the failure the lock ends released and user control ends enabled.
        Assert.False(locked);
        Assert.True(user);
    }
}
