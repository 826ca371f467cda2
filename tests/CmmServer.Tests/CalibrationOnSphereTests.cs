/*
 * Drives the sphere calibrations through lambdas that act in place of the machine, so no device is
 * needed. The first test simulates touches that stop where a straight move meets a fixed sphere.
 * It calibrates once to locate the sphere, then qualifies the same tool on the found centre and
 * expects the tool's offset back. The other two tests run the scanning-probe qualification with
 * every move failing. One checks the result code of a cancelled or failed run; the other checks
 * that the probe-response limits are read and written with a decimal point under a comma culture.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Threading;
using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Cmm.Server.Calibration;
using Vallerix.Cmm.Server.Devices.Interface;
using Vallerix.Math.Geometry;
using Xunit;

// 076's trigger calibration on a sphere that stands still in machine coordinates: a touch stops
// where the move from the last position to its target meets the sphere.
public class CalibrationOnSphereTests
{
    [Fact]
    public void QualifyAfterCalibrateWithTheSameToolGivesBackItsOffset()
    {
        // pos is shared state: goTo overwrites it with the target, and ptMeas moves it to the
        // touch point. With the centre at -65.5 and a radius of 12.5, the sphere's top is at z =
        // -53, 3 mm below the start at -50.
        double[] centre = { 100, 100, -65.5 }, pos = { 100, 100, -50 };
        const double radius = 12.5;
        var dataQ = new Queue<TactileData>();
        // The move is instantaneous and ignores the sphere; only ptMeas stops on contact.
        Func<int, tCmcPosition, RETURN_CODE> goTo = (tag, p) => { pos = new[] { p.X, p.Y, p.Z }; return RETURN_CODE.RET_SUCCESS; };
        Func<int, tCmcPosition, RETURN_CODE> ptMeas = (tag, p) =>
        {
            // d is the move from the current position to the target, and f runs from the sphere
            // centre to the current position. The touch is the first t in [0, 1] where |f + t·d|
            // equals the radius.
            double[] d = { p.X - pos[0], p.Y - pos[1], p.Z - pos[2] }, f = { pos[0] - centre[0], pos[1] - centre[1], pos[2] - centre[2] };
            // The quadratic is a·t² + 2b·t + c = 0 with c = |f|² − r², so disc below is the
            // reduced discriminant b² − a·c. Moving from z = -50 to -60 above the centre gives d =
            // (0, 0, -10) and f = (0, 0, 15.5), so a = 100, b = -155 and c = 84.
            double a = d[0] * d[0] + d[1] * d[1] + d[2] * d[2], b = f[0] * d[0] + f[1] * d[1] + f[2] * d[2];
            double disc = b * b - a * (f[0] * f[0] + f[1] * f[1] + f[2] * f[2] - radius * radius);
            // The smaller root is the first entry into the sphere. In the example, disc = 24025 −
            // 8400 = 15625, its root is 125, and t = (155 − 125) / 100 = 0.3, which stops at z =
            // -53. A negative disc means the line misses the sphere, so the full move is taken (t
            // = 1). The clamp keeps the stop between the start and the target.
            double t = disc < 0 ? 1 : Math.Min(1, Math.Max(0, (-b - Math.Sqrt(disc)) / a));
            pos = new[] { pos[0] + t * d[0], pos[1] + t * d[1], pos[2] + t * d[2] };
            // The touch is queued under the caller's tag and marked complete; the calibration
            // reads it back from dataQ, which it takes by ref.
            dataQ.Enqueue(new TactileData { tag = tag, cmmPoints = new[] { new tProbePoint { X = pos[0], Y = pos[1], Z = pos[2] } }, measComplete = true });
            return RETURN_CODE.RET_SUCCESS;
        };
        Func<bool, RETURN_CODE> locked = b => RETURN_CODE.RET_SUCCESS;
        Func<bool, bool, RETURN_CODE> enableUser = (b, f) => RETURN_CODE.RET_SUCCESS;
        var tool = TCalibrationTool.Empty();
        // The probe points down with a 2 mm offset in −z; that offset is what Qualify has to
        // reproduce.
        tool.PrimaryDirection = new TDirection(0, 0, -1);
        tool.Offset = new TOffset(0, 0, -2);
        var calibre = new TCalibreSphere { SteamDirection = new TDirection(0, 0, 1) };
        calibre.Strategy.Section = 1;
        // The diameter of 25 matches the radius the simulation uses.
        calibre.Sphere.Diameter = 25;
        var start = new tCmcPosition { X = 100, Y = 100, Z = -50 };

        var calibrated = new CalibrationResult();
        // The calibration touches the sphere from start and stores the sphere's found position in
        // calibrated.Calibre.Position.
        Assert.Equal(CALIB_RETURN_CODE.cCALIBCalibrateDone, new TTriggerCalibrationOnSphere { Calibre = calibre }
            .Calibrate(ref calibrated, tool, start, goTo, ptMeas, locked, enableUser, ref dataQ, CancellationToken.None));

        // The found centre is passed to the second run, which is marked as having a defined
        // centre.
        calibre.IsSphereCenterDefined = true;
        calibre.Sphere.Center = calibrated.Calibre.Position;
        // pos is reset because the first run left it at its last touch, and the simulated moves
        // continue from wherever pos is.
        pos = new double[] { 100, 100, -50 };
        var qualified = new CalibrationResult();
        Assert.Equal(CALIB_RETURN_CODE.cCALIBCalibrateDone, new TTriggerCalibrationOnSphere { Calibre = calibre }
            .Qualify(ref qualified, tool, start, goTo, ptMeas, locked, enableUser, ref dataQ, CancellationToken.None));
        // The offset is compared to 6 decimal places.
        Assert.Equal(0, qualified.Tool.Offset.x, 6);
        Assert.Equal(0, qualified.Tool.Offset.y, 6);
        Assert.Equal(-2, qualified.Tool.Offset.z, 6);
    }

    // The LSP X1 qualification must not report success when its deflection scans never ran.
    [Theory]
    [InlineData(true, CALIB_RETURN_CODE.CAL_ABORTED_BY_USER)]
    [InlineData(false, CALIB_RETURN_CODE.CAL_OTHERERROR)]
    public void LspX1QualificationReportsACancelledOrFailedScanRun(bool cancel, CALIB_RETURN_CODE expected)
    {
        // Every positioning move, point measurement and circle move fails, so the deflection scans
        // never collect data.
        Func<int, tCmcPosition, RETURN_CODE> fails = (tag, p) => RETURN_CODE.FAILED;
        Func<int, tCmcPosition, tCmcPosition, tCmcPosition, RETURN_CODE> circleFails = (tag, a, b, c) => RETURN_CODE.FAILED;
        Func<string, string, RETURN_CODE> setProp = (n, v) => RETURN_CODE.RET_SUCCESS;
        Func<double, RETURN_CODE> setDouble = d => RETURN_CODE.RET_SUCCESS;
        var tool = TCalibrationTool.Empty();
        tool.PrimaryDirection = new TDirection(0, 0, -1);
        var calibre = new TCalibreSphere { SteamDirection = new TDirection(0, 0, 1), IsSphereCenterDefined = true };
        calibre.Sphere.Diameter = 25;
        var cal = new TLSPX1CalibrationOnSphere(new tPolynomialCoefficients()) { Calibre = calibre };
        var result = new CalibrationResult();
        var dataQ = new Queue<TactileData>();

        // An already-cancelled token must give the user-abort code, and an uncancelled one the
        // general error code.
        Assert.Equal(expected, cal.QualifyScanProbe(ref result, tool, new tCmcPosition { Z = -50 }, (string n, ref string v) => RETURN_CODE.RET_SUCCESS, setProp,
            fails, circleFails, fails, b => RETURN_CODE.RET_SUCCESS, (t, c) => RETURN_CODE.RET_SUCCESS, fails, (b, f) => RETURN_CODE.RET_SUCCESS,
            (ref double d) => RETURN_CODE.RET_SUCCESS, (ref tDeflection d) => RETURN_CODE.RET_SUCCESS, setDouble, setDouble, setDouble,
            m => RETURN_CODE.RET_SUCCESS, b => RETURN_CODE.RET_SUCCESS, (ref tDeflection d) => RETURN_CODE.RET_SUCCESS,
            null, null, null, null, ref dataQ, new CancellationToken(cancel)));
    }

    // The I++ properties carry numbers with a point, whatever the server's culture.
    [Fact]
    public void LspX1ReadsAndWritesTheProbeResponseLimitsWithAPointUnderACommaCulture()
    {
        // The thread culture is saved and restored in finally, so the test's culture does not leak
        // into later tests on the same thread.
        CultureInfo culture = Thread.CurrentThread.CurrentCulture;
        // de-DE uses a comma as its decimal separator, so culture-dependent parsing or formatting
        // of "0.41" would go wrong.
        Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
        try
        {
            // The getter lambda fills in only these keys; any other property is left as the caller
            // passed it.
            var props = new Dictionary<string, string> { { "Tool.ScanPar.ProbeResponseScan.MoveInnerLimit", "0.41" }, { "Tool.ScanPar.ProbeResponseScan.MoveStopLimit", "0.4" } };
            // set records every property the qualification writes, keeping the last value per
            // name.
            var set = new Dictionary<string, string>();
            Func<int, tCmcPosition, RETURN_CODE> fails = (tag, p) => RETURN_CODE.FAILED;
            Func<double, RETURN_CODE> setDouble = d => RETURN_CODE.RET_SUCCESS;
            var tool = TCalibrationTool.Empty();
            tool.PrimaryDirection = new TDirection(0, 0, -1);
            var calibre = new TCalibreSphere { SteamDirection = new TDirection(0, 0, 1), IsSphereCenterDefined = true };
            calibre.Sphere.Diameter = 25;
            var result = new CalibrationResult();
            var dataQ = new Queue<TactileData>();

            new TLSPX1CalibrationOnSphere(new tPolynomialCoefficients()) { Calibre = calibre }.QualifyScanProbe(ref result, tool, new tCmcPosition { Z = -50 },
                (string n, ref string v) => { if (props.ContainsKey(n)) v = props[n]; return RETURN_CODE.RET_SUCCESS; }, (n, v) => { set[n] = v; return RETURN_CODE.RET_SUCCESS; },
                fails, (tag, a, b, c) => RETURN_CODE.FAILED, fails, b => RETURN_CODE.RET_SUCCESS, (t, c) => RETURN_CODE.RET_SUCCESS, fails, (b, f) => RETURN_CODE.RET_SUCCESS,
                (ref double d) => RETURN_CODE.RET_SUCCESS, (ref tDeflection d) => RETURN_CODE.RET_SUCCESS, setDouble, setDouble, setDouble,
                m => RETURN_CODE.RET_SUCCESS, b => RETURN_CODE.RET_SUCCESS, (ref tDeflection d) => RETURN_CODE.RET_SUCCESS,
                null, null, null, null, ref dataQ, CancellationToken.None);

            // The written value must use a point even under the comma culture.
            Assert.Equal("0.01", set["Tool.ScanPar.ProbeResponseScan.MoveOuterLimitInward"]);
            // the machine's limits lie in the band, so they stay
            Assert.False(set.ContainsKey("Tool.ScanPar.ProbeResponseScan.MoveInnerLimit"));
        }
        finally
        {
            // The saved culture is restored even when an assertion fails.
            Thread.CurrentThread.CurrentCulture = culture;
        }
    }
}
