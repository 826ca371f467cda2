/*
 * Checks compensation-table generation, backlash, LEC export and squareness and parallelism on
 * synthetic test documents. One helper builds and runs an incremental combined-table calculator.
 * Two tests use it: one checks its values at full precision and in resolution steps, and the other
 * exports it through a dialog that answers with a fixed path. The class setup calls StartSettings
 * once, before any test here runs.
 */
using System;
using System.IO;
using System.Linq;
using Analysis.Straightness.Analysis;
using ErrorCompensation;
using Meltazo.Calibration.UnitService.Interface;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Xunit;
using static AnalysisIso230.Tests.SyntheticTest;
using static AnalysisModules.Tests.AnalysisTests;

namespace AnalysisModules.Tests
{
    public class CompensationTests
    {
        /// <summary>
        /// Length unit looked up once by name and unit type, and used as the position unit of every
        /// calculator and exporter built here.
        /// </summary>
        private static readonly IUnit Millimetres = Units.FindUnit("millimetres", "UT_LENGTH");

        static CompensationTests()
        {
            StartSettings();
        }

        /// <summary>Stands in for the program's save dialog: it answers with a fixed file.</summary>
        private class SaveTo : ISaveFileDialogService
        {
            /// <summary>
            /// Path returned by all three dialog methods. An empty string makes the exporter write
            /// nothing, as the cancelled-export check shows.
            /// </summary>
            public string File;
            /// <summary>
            /// Set by the exporter and read back to check the file types it offers.
            /// </summary>
            public string Filter { get; set; }
            public string ShowSaveFileDialog(string startingPath) { return File; }
            public string ShowSaveFileDialog(string startingPath, string filename) { return File; }
            public string ShowSaveInFolderDialog(string startingPath) { return File; }
        }

        /// <summary>
        /// Builds the calculator over the interleaved synthetic document and generates its table.
        /// fullPrecision chooses between raw values in micrometres and whole steps of the 0.25 µm
        /// resolution, as the two halves of the first test show.
        /// </summary>
        private static CompensationCalculator Combined(bool fullPrecision)
        {
            // Interval 50 mm from reference 0: positions 0..200; the mean of all four runs at the
            // targets is 1, 1.5, 4 µm, interpolated 1, 1.25, 1.5, 2.75, 4.
            var test = Interleaved(Create()).TestDoc;
            var calculator = new CompensationCalculator(test, Millimetres)
            {
                CombinedTable = true, CompensationType = "Incremental", CompensationInterval = 50, CompensationResolution = 0.25,
                StartPosition = 0, EndPosition = 200, ReferencePosition = 0, ComputeRawErrorsWithFullPrecision = fullPrecision
            };
            calculator.GenerateCompensationValues(Channel, Micrometres, Millimetres);
            return calculator;
        }

        [Fact]
        public void CombinedTableHoldsCompensationRelativeToTheReference()
        {
            var c = Combined(true);

            Assert.Equal(new[] { 0.0, 50, 100, 150, 200 }, c.Positions.Select(p => p.Quantity));
            // Sign convention "as compensation": the negated error from the reference.
            Assert.Equal(new[] { 0, -0.25, -0.5, -1.75, -3 }, c.AbsError1.Select(e => e + 0));
            // Incremental values are the steps between neighbouring absolute values: 0, then -0.25
            // - 0, -0.5 + 0.25, -1.75 + 0.5 and -3 + 1.75.
            Assert.Equal(new[] { 0, -0.25, -0.25, -1.25, -1.25 }, c.IncrError1.Select(e => e + 0));

            // In steps of the 0.25 µm resolution.
            c = Combined(false);
            // Each absolute value divided by 0.25: -0.25 gives -1, -0.5 gives -2, -1.75 gives -7
            // and -3 gives -12.
            Assert.Equal(new[] { 0.0, -1, -2, -7, -12 }, c.AbsError1.Select(e => e + 0));
            Assert.Equal(new[] { 0.0, -1, -1, -5, -5 }, c.IncrError1.Select(e => e + 0));

            // Backlash: mean reverse minus mean forward reading, (6 - 20) / 6, to 2 decimals.
            Assert.Equal(-2.33, c.ComputeBacklashError(Channel, Micrometres), 9);
            // A document with no reverse runs gives a backlash of 0.
            Assert.Equal(0, new CompensationCalculator(Create(reverse: new double[0][]).TestDoc, Millimetres).ComputeBacklashError(Channel, Micrometres));
        }

        [Fact]
        public void RenExportWritesTheTableInBothLayouts()
        {
            var c = Combined(false);
            // Backlash is computed before exporting, so the LEC file carries its -2.33 line.
            c.ComputeBacklashError(Channel, Micrometres);
            // A fresh folder per run, so the two-file count at the end sees only this test's
            // output.
            string dir = Path.Combine(Path.GetTempPath(), "AnalysisModules.Tests", Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(dir);
            var test = Create(name: "Axis X.rtx").TestDoc;

            // Each layout is written to a file named after itself, and the same two-entry filter
            // is offered each time.
            foreach (var format in new[] { "LEC.REN", "LEC2.REN" })
            {
                var dialog = new SaveTo { File = Path.Combine(dir, format) };
                new ErrorCompensation.Compensation.LecFileExporter(dialog, c, test, Micrometres, null, Millimetres, 1, Strings) { CurrentFileFormat = format }.Export();
                Assert.Equal("LEC File|*.REN|LEC2 File|*.REN", dialog.Filter);
            }

            var lec = File.ReadAllLines(Path.Combine(dir, "LEC.REN"));
            Assert.StartsWith(Strings.GetString("UI_TestName").PadRight(30) + "Axis X.rtx", lec[0]);
            Assert.Contains(lec, l => l.StartsWith(Strings.GetString("BacklashError").PadRight(30) + "-2.33 "));
            // The second-to-last line holds index 4, position 150 and step value -5, in a 12-wide
            // left-aligned column followed by two 20-wide right-aligned columns.
            Assert.Equal(string.Format("{0,-12}{1,20}{2,20}", 4, 150, -5), lec[lec.Length - 2]);
            var lec2 = File.ReadAllLines(Path.Combine(dir, "LEC2.REN"));
            // The second layout ends with the five step values alone, one per line.
            Assert.Equal(new[] { "0", "-1", "-1", "-5", "-5" }, lec2.Skip(lec2.Length - 5));

            // A cancelled dialog writes nothing.
            new ErrorCompensation.Compensation.LecFileExporter(new SaveTo { File = "" }, c, test, Micrometres, null, Millimetres, 1, Strings) { CurrentFileFormat = "LEC.REN" }.Export();
            Assert.Equal(2, Directory.GetFiles(dir).Length);
        }

        [Fact]
        public void SquarenessAndParallelismComeFromTheSlopesOfTwoStraightnessTests()
        {
            // Readings in micrometres over targets in millimetres, as the straightness file reader
            // gives them. End-point slopes of the mean runs: (5 - 2) µm / 200 mm = 15 µm/m and
            // -2 µm / 200 mm = -10 µm/m.
            var first = Create(Forward, new double[0][]);
            // Runs of 0, 0, -1 and 0, 0, -3 average to 0, 0, -2, which gives the -10 µm/m slope.
            var second = Create(new[] { new[] { 0.0, 0, -1 }, new[] { 0.0, 0, -3 } }, new double[0][]);
            var analysis = new SquarenessAndParallelismAnalysis();

            // With slopes of 15 and -10 µm/m, -5 is the negated sum of the two slopes and 25 is
            // their difference.
            Assert.Equal(-5, analysis.PerformSquarenessAnalysis(first, Channel, second, Channel, Units).Quantity, 6);
            Assert.Equal(25, analysis.PerformParallelismAnalysis(first, Channel, second, Channel, Units).Quantity, 6);
            Assert.Equal(2.5, analysis.PerformRotationalParllelismAnalysis(first, Channel, second, Channel, Units).Quantity, 6);

            // The prism error (arc seconds) corrects the squareness; the trend that slope removal
            // stores (run by run: -5 and -15 µm/m, mean -10) is used as it is.
            analysis.PrismError = 1;
            second.Detrend(Channel, DetrendMethod.EndPointFit, TrendAvgCalcType.RunByRun, SettingsManager.Instance.GetDefaultSlopeUnit());
            var squareness = analysis.PerformSquarenessAnalysis(first, Channel, second, Channel, Units);
            // One arc second is 4.84813681109536 µm/m, added to the same -5 as before detrending.
            Assert.Equal(4.84813681109536 - 5, squareness.Quantity, 6);
            Assert.Equal("microns_per_metre", squareness.Unit.Name);
        }
    }
}
