/*
 * Checks the analysis core without a UI. Test files are read through FileTestRepository, either
 * written by the test itself or copied from the sample in the program's Data folder. They are then
 * exported, edited, offset, detrended or summarised, and the numbers are compared with values
 * traced from the sample. The constructor sets the current directory, unit service, settings
 * manager and persistence root folder before any repository is built. Most files go into a
 * per-test temporary folder that Dispose deletes. The sample has one channel, ATA, with four runs
 * over targets 0, 100 and 200; run 1 is in reverse.
 */
using System;
using System.IO;
using System.Linq;
using Meltazo.Calibration.UnitService;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Graph;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Maths;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.Valrevia.Model.Maths;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.Valrevia.Persistence;
using Meltazo.Calibration.Valrevia.Persistence.Writers;
using OxyPlot;
using OxyPlot.Axes;
using Xunit;

namespace AnalysisCore.Tests
{
    public class AnalysisCoreTests : IDisposable
    {
        /// <summary>
        /// The folder the test assembly runs from. It becomes the current directory and holds
        /// Data/Sample.rtl.
        /// </summary>
        private static readonly string Base = AppDomain.CurrentDomain.BaseDirectory;
        private readonly XmlUnitService m_units;
        /// <summary>
        /// A fresh folder per test instance. The constructor makes it the repository root, so a
        /// repository sees only what this test put there.
        /// </summary>
        private readonly string m_dir = Path.Combine(Path.GetTempPath(), "AnalysisCore.Tests", Guid.NewGuid().ToString("N"));

        public AnalysisCoreTests()
        {
            // As the analysis program starts: unit catalogue from the program folder, settings
            // through the XML serialisation service (here the local file beside the program).
            Directory.SetCurrentDirectory(Base);
            m_units = new XmlUnitService(new CurrentLocaleSettings());
            SettingsManager.IsUsingLocalFile = true;
            // The constructed object is not kept: the code reads it back through
            // SettingsManager.Instance. The constructor must therefore register itself as that
            // instance.
            new SettingsManager(new XmlSerializationService());
            // Gives settings the same unit catalogue (m_units) that every repository gets.
            SettingsManager.Instance.UnitService = m_units;
            Directory.CreateDirectory(m_dir);
            // Repositories look for tests under m_dir. The search test relies on this to list
            // exactly the one copied sample.
            PersistenceModuleSettings.Instance.Settings.RootFolderPath = m_dir;
        }

        public void Dispose()
        {
            Directory.Delete(m_dir, true);
        }

        private FileTestRepository Repository()
        {
            // A new repository on each call, all sharing m_units.
            return new FileTestRepository(m_units, new LocalisedResourceService());
        }

        private string CopySample()
        {
            // Always the same name, overwritten if present, so calling this twice in one test
            // returns the same file.
            string file = Path.Combine(m_dir, "Sample.rtl");
            File.Copy(Path.Combine(Base, "Data", "Sample.rtl"), file, true);
            return file;
        }

        private static double[] Deviations(ITestRun run)
        {
            // Single() requires the document to have exactly one channel. The quantities come back
            // in reading order.
            return run.ChannelMeasurements.Values.Single().Select(r => r.Value.ValueOf.Quantity).ToArray();
        }

        [Theory]
        [InlineData(".rtl", "Linear", "ATA")]
        [InlineData(".rta", "Angle", "Angular")]
        [InlineData(".sta", "Straight", "ATB")]
        public void XlFileOpensAndExportsToXl80FilesThatReadBack(string extension, string owner, string channel)
        {
            // The .rtl copy stays in m_dir. A second file with the wanted extension is built from
            // its text, with the owner and file-type lines changed. Together these select the
            // channel checked below: ATA, Angular or ATB.
            string file = Path.ChangeExtension(CopySample(), extension);
            File.WriteAllText(file, File.ReadAllText(Path.Combine(m_dir, "Sample.rtl"))
                .Replace("Owner: Linear", "Owner: " + owner).Replace("File type: RTL", "File type: " + extension.Substring(1).ToUpperInvariant()));
            var repo = Repository();
            var doc = repo.OpenTest(file, null).TestDoc;

            Assert.Equal(channel, doc.Channels.Keys.Single());
            Assert.Equal(4, doc.Result.Runs.Count);
            Assert.Equal(ApproachDirectionKind.Reverse, doc.Result.Runs[1].ApproachDirection);
            // Run 1 is the reverse run, reading 0.5, 1.5 and 2.5 at targets 0, 100 and 200.
            Assert.Equal(new[] { 0.5, 1.5, 2.5 }, Deviations(doc.Result.Runs[1]));
            Assert.Equal(new[] { 0.0, 100.0, 200.0 }, doc.Method.TargetInfo.Targets.Select(t => t.Quantity).ToArray());

            string export = Path.Combine(m_dir, "export");
            Directory.CreateDirectory(export);
            // The export goes to a new empty folder, so the only file there is the exported one.
            new XL80Exporter(m_units, export).Export(doc);
            var back = repo.OpenTest(Directory.GetFiles(export).Single(), null).TestDoc;
            // All four runs must keep their direction and deviations after the round trip.
            for (int r = 0; r < 4; r++)
            {
                Assert.Equal(doc.Result.Runs[r].ApproachDirection, back.Result.Runs[r].ApproachDirection);
                Assert.Equal(Deviations(doc.Result.Runs[r]), Deviations(back.Result.Runs[r]));
            }
        }

        [Theory]
        [InlineData(".rtx")]
        [InlineData(".rtd")]
        public void DynamicCaptureFileOpens(string extension)
        {
            // A text header, then the samples as binary doubles (.rtx) or singles (.rtd).
            string file = Path.Combine(m_dir, "Capture" + extension);
            using (var w = new BinaryWriter(File.Create(file)))
            {
                // The header declares 3 samples at rate 10. After it come the raw samples, 8 bytes
                // each for .rtx and 4 for .rtd.
                w.Write(System.Text.Encoding.ASCII.GetBytes("HEADER::\nOwner: Linear\nVersion no: V1.0\nTARGET DATA::\nSample-number: 3\nSample-rate: 10\nFlags: 0 0 0 0 0\nUSER-TEXT::\nMachine: Mill 1\nSerial No: S-42\nDate: 2021-03-05 10:30\nBy: Tester\nDEVIATIONS::\nRun Target Data:\n"));
                foreach (var v in new[] { 0.25, 0.5, 0.75 })
                {
                    // 0.25, 0.5 and 0.75 are exact in single precision, so the exact equality
                    // below also holds for .rtd.
                    if (extension == ".rtx") w.Write(v); else w.Write((float)v);
                }
            }

            var doc = Repository().OpenTest(file, null).TestDoc;
            Assert.Equal("Mill 1", doc.AxesUnderTest.Machine.Name);
            Assert.Equal(new[] { 0.25, 0.5, 0.75 }, Deviations(doc.Result.Runs.Single()));
            // Rate 10 gives targets 1/10 = 0.1 apart.
            Assert.Equal(0.1, doc.Method.TargetInfo.Targets[1].Quantity - doc.Method.TargetInfo.Targets[0].Quantity, 9);
        }

        [Fact]
        public void FlatnessFileOpensWithOneRunPerLine()
        {
            // A Moody (union jack) plate: reading counts of the X, Y and diagonal lines, then eight lines.
            string file = Path.Combine(m_dir, "Plate.rtn");
            // Three target counts of 2, then RUN-COUNT=8. Line i reads 0.0, i and 2.0, so run 7
            // reads 0, 7 and 2.
            File.WriteAllText(file, "RTS DATA::\nFOOT SIZE=100\nTargets :\n2\n2\n2\nUSER-TEXT::\nMachine: Plate 1\nRUN-COUNT=8\n"
                + string.Concat(Enumerable.Range(0, 8).Select(i => "0.0 " + i + ".0 2.0\n")) + "EOF::\n");
            var doc = Repository().OpenTest(file, null).TestDoc;
            Assert.Equal("Flatness", doc.Channels.Keys.Single());
            Assert.Equal(8, doc.Result.Runs.Count);
            Assert.Equal(new[] { 0, 7.0, 2 }, Deviations(doc.Result.Runs[7]));
        }

        [Fact]
        public void MissingOrMalformedTestFileIsRejected()
        {
            var repo = Repository();
            // A missing file must throw ArgumentException specifically. The malformed file, with
            // non-numeric x and y, may throw any exception type.
            Assert.Throws<ArgumentException>(() => repo.OpenTest(Path.Combine(m_dir, "none.rtl"), null));
            string bad = Path.Combine(m_dir, "bad.rtl");
            File.WriteAllText(bad, "HEADER::\nFile type: RTL\nDEVIATIONS::\nRun Target Data:\n1 x y\n");
            Assert.ThrowsAny<Exception>(() => repo.OpenTest(bad, null));
        }

        [Fact]
        public void FileRepositorySavesListsLoadsAndSearchesTests()
        {
            var repo = Repository();
            CopySample();
            // m_dir holds only Sample.rtl at this point, so exactly one header is listed.
            var header = repo.GetAllHeadersAsync().Result.Single();
            Assert.Equal("Sample", header.Name);

            var test = repo.GetTestAsync(header.Id).Result;
            test.TestDoc.Comments["TestNotes"] = "checked";
            // Update returns true when it succeeds. A fresh GetTestAsync then returns the saved
            // notes along with run 2's readings 0.2, 1.2 and 2.2.
            Assert.True(repo.Update(header.Id, test));
            var reloaded = repo.GetTestAsync(header.Id).Result.TestDoc;
            Assert.Equal("checked", reloaded.Comments["TestNotes"]);
            Assert.Equal(new[] { 0.2, 1.2, 2.2 }, Deviations(reloaded.Result.Runs[2]));

            // The upper-case fragment SAMP matches the name Sample, so the search ignores case.
            Assert.Single(repo.QuickSearch("SAMP").Result);
            Assert.Empty(repo.QuickSearch("no such test").Result);
            // .Result wraps the task's failure in an AggregateException. For an unknown id, the
            // inner exception is ArgumentException.
            var unknown = Assert.Throws<AggregateException>(() => repo.GetTestAsync(Guid.NewGuid()).Result);
            Assert.IsType<ArgumentException>(unknown.InnerException);
        }

        [Fact]
        public void OneXl80WriterRewritesEachFileFromItsFirstUserField()
        {
            string first = CopySample(), second = Path.Combine(m_dir, "Second.rtl");
            File.Copy(first, second);
            var doc = Repository().OpenTest(first, null).TestDoc;
            var writer = new XL80Writer(m_units);
            // The same writer and document are written to two files that started as identical
            // copies. The two results must have equal text, so nothing from the first write
            // carries into the second.
            writer.Write(new Uri(first), doc, "");
            writer.Write(new Uri(second), doc, "");
            Assert.Equal(File.ReadAllText(first), File.ReadAllText(second));
        }

        [Fact]
        public void DetrenderRemovesAndRestoresLinearTrends()
        {
            double[] x = { 0, 1, 2, 3 };
            double[] y = { 1, 3.5, 5, 7 };
            // The endpoints (0,1) and (3,7) give slope (7−1)/3 = 2 and intercept 1. Subtracting
            // 2x+1 in place leaves 0, 0.5, 0 and 0.
            var trend = DataDetrender.DetrendByEndpoints(x, y);
            Assert.Equal(2, trend.Slope, 9);
            Assert.Equal(1, trend.Intercept, 9);
            Assert.Equal(new[] { 0, 0.5, 0, 0 }, y.Select(v => Math.Round(v, 9)));
            // Adds 2x+1 back into the same array, restoring the original input.
            DataDetrender.UndoDetrend(x, y, trend);
            Assert.Equal(new[] { 1, 3.5, 5, 7 }, y.Select(v => Math.Round(v, 9)));

            // These points already lie on y = 2x+1, so least squares finds the same line.
            var fit = DataDetrender.DetrendByLeastSquares(x, new double[] { 1, 3, 5, 7 });
            Assert.Equal(2, fit.Slope, 9);
            Assert.Equal(1, fit.Intercept, 9);
            // Arrays of 4 and 3 values are rejected with ArgumentException.
            Assert.Throws<ArgumentException>(() => DataDetrender.DetrendByEndpoints(x, new double[3]));
        }

        [Fact]
        public void OffsetterZeroesTheReadingAtAPositionAndUndoes()
        {
            var doc = Repository().OpenTest(CopySample(), null).TestDoc;
            var offsetter = new DataOffsetter(doc, new[] { "ATA" });
            // Run 0 reads 1 at position 100, so 1 is subtracted from every reading of every run.
            // Run 0 becomes −1, 0, 1 and reverse run 1 becomes −0.5, 0.5, 1.5.
            offsetter.OffsetZeroPoint(ZeroPointOffsetTypes.SingleRun, 100, 0, "ATA");
            Assert.Equal(new[] { -1.0, 0, 1 }, Deviations(doc.Result.Runs[0]));
            Assert.Equal(new[] { -0.5, 0.5, 1.5 }, Deviations(doc.Result.Runs[1]));
            // The applied amount is recorded in the result's test parameters. UndoOffset restores
            // the readings and removes that key.
            Assert.True(doc.Result.TestParameters.ContainsKey(DataOffsetter.KeyZPOffsetAmount));
            offsetter.UndoOffset();
            Assert.Equal(new[] { 0.0, 1, 2 }, Deviations(doc.Result.Runs[0]));
            Assert.False(doc.Result.TestParameters.ContainsKey(DataOffsetter.KeyZPOffsetAmount));
        }

        [Fact]
        public void StatisticsPerTargetAndDirection()
        {
            var doc = Repository().OpenTest(CopySample(), null).TestDoc;
            var maths = new MathUtility(doc, "ATA");
            // Target index 1 (position 100): forward readings 1.0 (run 0) and 1.2 (run 2) average
            // 1.1. Reverse readings 1.5 (run 1) and 1.7 (run 3) average 1.6.
            Assert.Equal(1.1, maths.GetMeanDeviation(1, (int)DirectionFlag.Forward), 9);
            Assert.Equal(1.6, maths.GetMeanDeviation(1, (int)DirectionFlag.Reverse), 9);
            // Readings 1.0 and 1.2 about the mean 1.1 give squared deviations 0.01 + 0.01 = 0.02.
            // Dividing by n−1 = 1 gives a standard deviation of √0.02.
            Assert.Equal(Math.Sqrt(0.02), maths.GetStdDeviation(1, 1.1, 0), 9);
            double min = 0, max = 0;
            // At target 2 the four runs read 2.0, 2.5, 2.2 and 2.7. Both ref arguments are
            // overwritten with the minimum and maximum.
            maths.GetMinMaxDeviations(2, ref min, ref max, null);
            Assert.Equal(2.0, min, 9);
            Assert.Equal(2.7, max, 9);
            Assert.Equal(new[] { 0.7, 1.7, 2.7 }, maths.GetMeasurements(1, 1).Select(m => m.Quantity));
        }

        [Fact]
        public void ReportPrintsToPdfAndGraphToPng()
        {
            string html = Path.Combine(m_dir, "report.html");
            File.WriteAllText(html, "<html><body><h1>Linear accuracy</h1><p>Deviation 1.5 um</p></body></html>");
            // The footer names the analysis program beside the libraries; this test assembly plays it.
            File.Copy(typeof(AnalysisCoreTests).Assembly.Location, Path.Combine(Base, "Meltazo.Calibration.Explore.exe"), true);
            PdfPrintService.VirtualMode = true;
            // The PDF name is "Test " plus a fresh GUID, so Single finds only this call's file in
            // the shared temp folder.
            new PdfPrintService("Report", string.Empty, "Test " + Guid.NewGuid().ToString("N")).ViewPdf(html);
            string pdf = Directory.GetFiles(Path.Combine(Path.GetTempPath() + "Lonsbrough"), "Test *.pdf").Single();
            // A PDF file begins with %PDF.
            Assert.StartsWith("%PDF", File.ReadAllText(pdf));

            // GraphFactory styles come from WPF colours, which do not load under Mono: the plot is
            // built from the library's series type directly.
            var plot = new PlotModel { Title = "Deviations" };
            plot.Axes.Add(new LinearAxis { Position = AxisPosition.Bottom, Title = "Position" });
            var series = new LonsbroughLineSeries("Run 1");
            series.Points.Add(new DataPoint(0, 0));
            series.Points.Add(new DataPoint(100, 1.5));
            plot.Series.Add(series);
            string png = Path.Combine(m_dir, "graph.png");
            OxyPlot.Wpf.PngExporter.Export(plot, png, 400, 300, OxyColors.White);
            // These are the first four bytes of the PNG file signature.
            Assert.Equal(new byte[] { 0x89, 0x50, 0x4E, 0x47 }, File.ReadAllBytes(png).Take(4));
        }

        [Fact]
        public void DynamicCaptureWithoutActualSampleRateKeepsItsActualTimes()
        {
            // Triggered one sample late at 10 Hz, and no actual sample rate in the header.
            string file = Path.Combine(m_dir, "Capture.rtx");
            using (var w = new BinaryWriter(File.Create(file)))
            {
                // The same header as the first capture test plus TriggerPoint: 1. Only doubles are
                // written.
                w.Write(System.Text.Encoding.ASCII.GetBytes("HEADER::\nOwner: Linear\nVersion no: V1.0\nTARGET DATA::\nSample-number: 3\nSample-rate: 10\nTriggerPoint: 1\nFlags: 0 0 0 0 0\nUSER-TEXT::\nMachine: Mill 1\nDEVIATIONS::\nRun Target Data:\n"));
                foreach (var v in new[] { 0.25, 0.5, 0.75 })
                {
                    w.Write(v);
                }
            }

            var run = Repository().OpenTest(file, null).TestDoc.Result.Runs.Single();
            // At 10 Hz the samples are 0.1 apart. With the trigger at sample 1, the times are
            // −0.1, 0 and 0.1, rounded to 9 places before comparing.
            Assert.Equal(new[] { -0.1, 0, 0.1 }, run.ActualTargets.Select(t => Math.Round(t.Quantity, 9)));
        }

        [Fact]
        public void OldStraightnessFileWithAnOddUnidirectionalRunCountOpens()
        {
            // The older straightness layout: unidirectional (second flag 1), three runs.
            string file = Path.Combine(m_dir, "Old.sta");
            // Three runs of three readings, the second run all zeros. The document opens with two
            // runs, and its second run is the file's third (0.2, 1.2, 2.2).
            File.WriteAllText(file, "Target-count: 3\nTargets :\n0 100 200\n0 1 0\nUSER-TEXT:\nMachine: Mill 1\nSerial No: S-42\nDate: 10:30 Mar 05 21\nBy: Tester\nAxis: X\nLocation: Lab\nTITLE: Old\nRUN-COUNT=3\nDEVIATIONS\n"
                + "1 1 0.0\n1 2 1.0\n1 3 2.0\n2 1 0.0\n2 2 0.0\n2 3 0.0\n3 1 0.2\n3 2 1.2\n3 3 2.2\nEOF\n");
            var doc = Repository().OpenTest(file, null).TestDoc;
            Assert.Equal(2, doc.Result.Runs.Count);
            Assert.Equal(new[] { 0.2, 1.2, 2.2 }, Deviations(doc.Result.Runs[1]));
        }

        [Fact]
        public void TwoZeroPointOffsetsAreBothUndone()
        {
            var doc = Repository().OpenTest(CopySample(), null).TestDoc;
            // Two separate offsetters act on the same document. The first subtracts 1, read at
            // 100. Run 0 then reads 1 at 200, which the second subtracts, leaving −2, −1, 0.
            new DataOffsetter(doc, new[] { "ATA" }).OffsetZeroPoint(ZeroPointOffsetTypes.SingleRun, 100, 0, "ATA");
            new DataOffsetter(doc, new[] { "ATA" }).OffsetZeroPoint(ZeroPointOffsetTypes.SingleRun, 200, 0, "ATA");
            Assert.Equal(new[] { -2.0, -1, 0 }, Deviations(doc.Result.Runs[0]));
            // A third, new offsetter undoes both offsets, so the offset history is kept in the
            // document rather than in an offsetter instance.
            new DataOffsetter(doc, new[] { "ATA" }).UndoOffset();
            Assert.Equal(new[] { 0.0, 1, 2 }, Deviations(doc.Result.Runs[0]));
        }

        [Fact]
        public void InvalidReadingsWithNoValidNeighbourAboveTakeTheMeanOfTheValidOnes()
        {
            // Run 1 reads 3 at the first target and nothing valid after it.
            string file = CopySample();
            // The replacements depend on the sample's exact column spacing. If that spacing
            // differs, nothing is replaced and run 0 keeps its valid readings.
            File.WriteAllText(file, File.ReadAllText(file).Replace("1   1      0.000", "1   1      3.000")
                .Replace("1   2      1.000", "1   2      -100000000000000000000.000").Replace("1   3      2.000", "1   3      -100000000000000000000.000"));
            var doc = Repository().OpenTest(file, null).TestDoc;
            // Both invalid readings become the mean of the valid ones, here just 3.
            Assert.Equal(new[] { 3.0, 3, 3 }, Deviations(doc.Result.Runs[0]));
        }

        [Theory]
        [InlineData(".rtl", "Linear")]
        [InlineData(".rta", "Angle")]
        [InlineData(".sta", "Straight")]
        public void TestWithoutEnvironmentLogExportsToXl80FileThatReadsBack(string extension, string owner)
        {
            string file = Path.ChangeExtension(CopySample(), extension);
            File.WriteAllText(file, File.ReadAllText(Path.Combine(m_dir, "Sample.rtl"))
                .Replace("Owner: Linear", "Owner: " + owner).Replace("File type: RTL", "File type: " + extension.Substring(1).ToUpperInvariant()));
            var repo = Repository();
            var doc = repo.OpenTest(file, null).TestDoc;
            ((TestResult)doc.Result).EnvironmentalLog = null;

            string export = Path.Combine(m_dir, "export");
            Directory.CreateDirectory(export);
            new XL80Exporter(m_units, export).Export(doc);
            var back = repo.OpenTest(Directory.GetFiles(export).Single(), null).TestDoc;
            // Only the last run is compared after the round trip.
            Assert.Equal(Deviations(doc.Result.Runs[3]), Deviations(back.Result.Runs[3]));
        }
    }
}
