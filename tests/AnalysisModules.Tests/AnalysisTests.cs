/*
 * Runs the analysis service of each module (ASME B5.54, VDI 3441, VDI 2617, the Meltazo linear and
 * straightness analyses, ISO 10360) on SyntheticTest documents and compares each result with a
 * hand calculation written beside it. StartSettings prepares the settings once and is shared with
 * other test classes. Interleaved reorders runs for analyses that tell direction by run index.
 * Container, Service, Feature and AssertResults build a module, take its named service, and check
 * result quantities by key. The last test reads the test notes out of the document's comments.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using Meltazo.Calibration.UnitService.Interface;
using Meltazo.Calibration.Valrevia.Infrastructure.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Model.Analysis;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Interface;
using Meltazo.Calibration.Valrevia.Model.Test;
using Meltazo.Calibration.Valrevia.Infrastructure.Interfaces;
using Microsoft.Practices.Prism.PubSubEvents;
using Microsoft.Practices.Unity;
using Xunit;
using static AnalysisIso230.Tests.SyntheticTest;

namespace AnalysisModules.Tests
{
    /// <summary>
    /// Each module's analysis on the shared synthetic test (targets 0, 100, 200 mm; forward runs
    /// 1 2 5 / 3 4 5 and reverse runs -1 0 2 / 1 0 4 micrometres): forward means 2, 3, 5, reverse
    /// means 0, 0, 3, s+ = √2, √2, 0, s- = √2, 0, √2 (n - 1), reversals 2, 3, 2.
    /// </summary>
    public class AnalysisTests
    {
        /// <summary>
        /// Internal so that other test classes in this assembly can reuse the same √2 and string
        /// service.
        /// </summary>
        internal static readonly double R2 = Math.Sqrt(2);
        internal static readonly IStringService Strings = new LocalisedResourceService();

        static AnalysisTests()
        {
            // Through the guard in StartSettings, settings are set up only once, whichever test
            // class starts first.
            StartSettings();
        }

        /// <summary>As the analysis program starts: settings from the local file beside the program.</summary>
        internal static void StartSettings()
        {
            // If another class, such as ModuleTests, has already switched to the local file, the
            // manager is not built a second time.
            if (!SettingsManager.IsUsingLocalFile)
            {
                SettingsManager.IsUsingLocalFile = true;
                new SettingsManager(new XmlSerializationService());
                SettingsManager.Instance.UnitService = Units;
            }
        }

        /// <summary>Forward and reverse runs alternating, as the analyses that tell directions by run index expect.</summary>
        internal static AnalysisTestDocument Interleaved(AnalysisTestDocument test)
        {
            // Changes the document's run list in place and returns the same test. Create's order
            // F1 F2 R1 R2 becomes F1 R1 F2 R2, and run numbers keep their values 1, 3, 2, 4.
            var runs = test.TestDoc.Result.Runs;
            var forward = runs.Where(r => r.ApproachDirection == ApproachDirectionKind.Forward).ToList();
            var reverse = runs.Where(r => r.ApproachDirection == ApproachDirectionKind.Reverse).ToList();
            runs.Clear();
            for (int i = 0; i < forward.Count; i++)
            {
                runs.Add(forward[i]);
                // A reverse run is added only after a forward run of the same index, so reverse
                // runs beyond the forward count are not put back.
                if (i < reverse.Count) runs.Add(reverse[i]);
            }

            return test;
        }

        /// <summary>
        /// Unlike the ModuleTests container, this one also registers the unit service.
        /// </summary>
        internal static IUnityContainer Container()
        {
            var container = new UnityContainer();
            container.RegisterInstance<IEventAggregator>(new EventAggregator());
            container.RegisterInstance<IStringService>(Strings);
            container.RegisterInstance<IUnitService>(Units);
            return container;
        }

        /// <summary>The module's analysis service under the name the analysis program's API mode asks for.</summary>
        internal static IAnalysisService Service(IAnalysisModule module, string name)
        {
            // The module's services are looked up by name, such as "VDI 3441" or "VDI 2617".
            return module.AnalysisServices[name];
        }

        internal static AnalysisFeature Feature(IAnalysisService s, string key)
        {
            // The cast exposes the target and run numbers of the extreme values, and it throws if
            // a result is not an AnalysisFeature.
            return (AnalysisFeature)s.AnalysisResult.Results[key];
        }

        internal static void AssertResults(IAnalysisService s, params object[] keysAndValues)
        {
            for (int i = 0; i < keysAndValues.Length; i += 2)
            {
                double value = Feature(s, (string)keysAndValues[i]).Value.Quantity;
                // On failure, the message shows the key and the quantity the analysis actually
                // produced.
                Assert.True(Math.Abs(Convert.ToDouble(keysAndValues[i + 1]) - value) < 1e-9, keysAndValues[i] + " = " + value);
            }
        }

        [Fact]
        public void Asme554_GivesLinearDisplacementAccuracyReversalAndPeriodicError()
        {
            var s = new Meltazo.Calibration.Valrevia.Asme554.Analysis.Asme554PlotAnalysis { TargetUnit = Units.FindUnit("millimetres", "UT_LENGTH") };
            s.Analyse(Create(), Channel);

            // LDA: spread of all means 5 - 0, max on the forward series at target 2, min on the reverse series at target 0.
            AssertResults(s, "LinearDisplacementAccuracy", 5, "MaxReversalError", 3);
            var lda = Feature(s, "LinearDisplacementAccuracy");
            Assert.Equal(new[] { 2, 0, 0, 1 }, new[] { lda.MaxTargetNumber, lda.MaxRunNumber, lda.MinTargetNumber, lda.MinRunNumber });
            Assert.Equal(1, Feature(s, "MaxReversalError").MaxTargetNumber);
            // At target 0 this is the forward mean 2 plus 3·s+, with s+ = √2.
            Assert.Equal(2 + 3 * R2, s.StatsSeries["ForwardMeanAdd3s"][0].Quantity, 9);
            // The range of all four readings at each target: 1 3 -1 1 gives 4, 2 4 0 0 gives 4,
            // and 5 5 2 4 gives 3.
            Assert.Equal(new[] { 4.0, 4, 3 }, s.StatsSeries["BidiRep"].Select(m => m.Quantity));

            // A one-way test gives the periodic error: spread of the forward means 5 - 2.
            s.Analyse(Create(reverse: new double[0][]), Channel);
            AssertResults(s, "PeriodicError", 3);
            // Without reverse runs there is no linear displacement accuracy result at all.
            Assert.False(s.AnalysisResult.Results.ContainsKey("LinearDisplacementAccuracy"));
        }

        [Fact]
        public void Vdi3441_GivesPositionalDeviationUncertaintyReversalAndScatter()
        {
            var s = Service(new Meltazo.Calibration.Valrevia.Vdi3341.Vdi3441Module(Container()), "VDI 3441");
            s.Analyse(Create(), Channel);

            // P = 1, 1.5, 4; scatter 3(s+ + s-) = 6√2, 3√2, 3√2; band P ± (U + scatter) / 2:
            // top 5 + 1.5√2 at target 2, bottom -3√2 at target 0.
            AssertResults(s, "PositionalDeviation", 3, "MaximumReversal", 3, "MeanReversal", 7 / 3.0,
                "MaximumScatter", 6 * R2, "MeanScatter", 4 * R2, "PositionalUncertainty", 5 + 4.5 * R2);
            // The top of the band lies at target 2 and the bottom at target 0.
            Assert.Equal(new[] { 2, 0 }, new[] { Feature(s, "PositionalUncertainty").MaxTargetNumber, Feature(s, "PositionalUncertainty").MinTargetNumber });

            // Conversion to millimetres turns P = 3 µm into 0.003.
            s.ChangeAnalysisUnits(Units.FindUnit("millimetres", "UT_LENGTH"));
            Assert.Equal(0.003, Feature(s, "PositionalDeviation").Value.Quantity, 12);

            // A one-way test is refused because reversal needs both directions, and a null test is
            // refused with ArgumentNullException.
            Assert.Throws<ArgumentException>(() => s.Analyse(Create(reverse: new double[0][]), Channel));
            Assert.Throws<ArgumentNullException>(() => s.Analyse(null, Channel));
        }

        [Fact]
        public void Vdi3441_AnalysesAgainOnTheSameInput()
        {
            // As its summary says: PerformVdiAnalysis runs the analysis once more after Analyse.
            var s = new Meltazo.Calibration.Vdi3341.Analysis.AnalysisService(Strings);
            s.Analyse(Create(), Channel);
            // Running the analysis a second time gives the same values, so results are not added
            // onto the previous ones.
            s.PerformVdiAnalysis();

            AssertResults(s, "PositionalDeviation", 3, "MaximumReversal", 3, "MeanScatter", 4 * R2);
        }

        [Fact]
        public void Vdi2617_UMaxIsTheNarrowestBandOfParallelLinesAfterDetrending()
        {
            // Each run is symmetric (no slope of its own): the residuals of the least-squares
            // lines are (a - b) / 3 · (1, -2, 1), i.e. -1 2 -1, 0 0 0, 1 -2 1 and -1 2 -1; the
            // narrowest band between parallel lines is 2 - (-2) = 4.
            var test = Create(new[] { new[] { 1.0, 4, 1 }, new[] { 0.0, 0, 0 } }, new[] { new[] { 2.0, -1, 2 }, new[] { 0.0, 3, 0 } });
            var s = Service(new Meltazo.Calibration.Valrevia.Analysis.Vdi2617.AnalysisModule(Container()), "VDI 2617");
            s.Analyse(test, Channel);

            AssertResults(s, "UMax", 4);
            // The detrending does not write back into the test: the first reading is still 1.
            Assert.Equal(1.0, test.TestDoc.Result.Runs[0].ChannelMeasurements[Channel][0].Value.ValueOf.Quantity);
            // A one-way test is refused with ArgumentException.
            Assert.Throws<ArgumentException>(() => s.Analyse(Create(reverse: new double[0][]), Channel));
        }

        [Fact]
        public void Vdi2617_TemplateCountsReadingsOutsideTheBand()
        {
            // Half-widths A/2 + K·|x - x0| = 1, 2, 3 µm; the centre search settles at -2 (sign-
            // flipped readings), where only the reading 1 (run 1 reverse, target 0) lies outside.
            var s = new Meltazo.Calibration.Valrevia.Analysis.Vdi2617.Analysis.TemplateAnalysisService
            {
                Ap = 2, Kp = 0.01, Bp = 10, OriginPosition = 0,
                MeasurementUnit = Micrometres, TargetUnit = Units.FindUnit("millimetres", "UT_LENGTH")
            };
            // Interleaved because the template finds direction by run index.
            s.Analyse(Interleaved(Create()), Channel);

            // The centre is a decimal value, so the expected value is the literal -2m.
            Assert.Equal(-2m, s.TemplateCenter);
            Assert.Equal(1, s.TotalPointsOutside);
            // Target 0 has 1 of its 4 readings outside, which is 25% at both the reference and the
            // worst position. Targets 1 and 2 have none, so the best is 0 and the mean is (25 + 0
            // + 0) / 3 ≈ 8.333.
            Assert.Equal(new[] { 25, 25, 0, 8.333 }, new[] { s.PercentageOutAtRefPosition, s.PercentageOutAtWorstPosition, s.PercentageBestOut, Math.Round(s.PercentageMeanOut, 3) });
            // Create numbered the first reverse run 3. It lies outside only at target 0.
            Assert.Equal(new[] { true, false, false }, s.OutPositionStatuses["Run 3 (-)"]);
        }

        [Fact]
        public void Meltazo_LinearAnalysisTakesSpreadsOverRunsAndDirections()
        {
            var s = Service(new Meltazo.Calibration.Valrevia.Meltazo.EvvaRelModule(Container()), "Meltazo Analysis");
            s.Analyse(Interleaved(Create()), Channel);

            // All readings -1..5; forward spreads 2, 2, 0; reverse 2, 0, 2; envelopes 4, 4, 3.
            AssertResults(s, "OverallAccuracy", 6, "FwRep", 2, "BwRep", 2, "BidirectionalRepeatability", 4);
            var accuracy = Feature(s, "OverallAccuracy");
            // The reading 5 of interleaved run 0 at target 2 is the maximum, and the -1 of run 1,
            // the first reverse run, at target 0 is the minimum.
            Assert.Equal(new[] { 2, 0, 0, 1 }, new[] { accuracy.MaxTargetNumber, accuracy.MaxRunNumber, accuracy.MinTargetNumber, accuracy.MinRunNumber });

            s.Analyse(Create(reverse: new double[0][]), Channel);
            // Forward only, readings run from 1 to 5, so accuracy is 4 and the forward spread
            // stays 2.
            AssertResults(s, "OverallAccuracy", 4, "FwRep", 2);

            // One run reports no repeatability.
            s.Analyse(Create(Forward.Take(1).ToArray(), new double[0][]), Channel);
            // With a single run, only OverallAccuracy is reported; the repeatability keys are
            // absent.
            Assert.Equal(new[] { "OverallAccuracy" }, s.AnalysisResult.Results.Keys);
            Assert.Throws<ArgumentException>(() => s.Analyse(null, Channel));
        }

        [Fact]
        public void Meltazo_StraightnessRemovesTheEndPointOrLeastSquaresLine()
        {
            // Runs 1 4 3 and 2 3 4: end-point residuals 0 2 0 and 0 0 0 (means 0 1 0, s at the
            // middle √2); least-squares residuals -2/3 4/3 -2/3 and 0 0 0 (means -1/3 2/3 -1/3,
            // s at the middle 2√2/3). Repeatability 6s; accuracy spans the mean ± 3s bands.
            var runs = new[] { new[] { 1.0, 4, 3 }, new[] { 2.0, 3, 4 } };
            var module = new Meltazo.Calibration.Valrevia.Meltazo.MeltazoStraightnessModule(Container());
            var endPoint = Service(module, "EndPointStraightnessAnalysisService");
            endPoint.Analyse(Create(runs, new double[0][]), Channel);
            var leastSquares = Service(module, "LeastSquaresStraightnessAnalysisService");
            leastSquares.Analyse(Create(runs, new double[0][]), Channel);

            // End point: 6·√2 for both repeatability and accuracy. Least squares: 6·(2√2/3) = 4√2.
            AssertResults(endPoint, "StraightnessError", 1, "UnidirectionalRepeatability", 6 * R2, "OverallAccuracy", 6 * R2);
            AssertResults(leastSquares, "StraightnessError", 1, "UnidirectionalRepeatability", 4 * R2, "OverallAccuracy", 4 * R2);
            // Rounded to 9 decimals because the residuals come from floating-point line fits.
            Assert.Equal(new[] { 0.0, 1, 0 }, endPoint.Series["Mean Forward"].Select(m => Math.Round(m.Quantity, 9)));
            Assert.Equal(-1 / 3.0, leastSquares.Series["Mean Forward"][0].Quantity, 9);
            // The names are read from the concrete service types.
            Assert.Equal("Tripleplot end point fit", ((Meltazo.Calibration.Valrevia.EvvaRel.EndPointStraightnessAnalysisService)endPoint).Name);
            Assert.Equal("Tripleplot least square fit", ((Meltazo.Calibration.Valrevia.EvvaRel.LeastSquaresStraightnessAnalysisService)leastSquares).Name);
        }

        [Fact]
        public void Iso10360_TakesTheErrorOfEachPairAndTheRangeOverRuns()
        {
            // Pairs (target 0, target 1): errors 1, 3, 4 µm; range (4 - 1) · 1.73.
            var s = (Meltazo.Calibration.Analysis.Iso10360.ISO_10360_Analysis)Service(new Meltazo.Calibration.Analysis.Iso10360.Iso10360_AnalysisModule(Container()), "ISO 10360-1");
            // Pairs per run: 2 - 1 = 1, 6 - 3 = 3 and 4 - 0 = 4 µm.
            s.Analyse(Create(new[] { new[] { 1.0, 2, 5 }, new[] { 3.0, 6, 5 }, new[] { 0.0, 4, 0 } }, new double[0][]), Channel);

            // Converted to micrometres before comparing, so the check does not depend on the unit
            // in which the result is held.
            Assert.Equal(4, Feature(s, "MaxPermissibleError").Value.ToUnit(Micrometres).Quantity, 9);
            Assert.Equal(3 * 1.73, Feature(s, "MaxRepeatabilityRange").Value.ToUnit(Micrometres).Quantity, 9);
            // Three summary statistics, as many as there are runs here.
            Assert.Equal(3, s.SummaryStatistics.Count);
        }

        [Fact]
        public void TemplateAnalysesCountOnlyTheReadingsOfTheirLastCall()
        {
            // The VDI 2617 and ISO 10360 templates analysed twice on one instance: the second call
            // gives the first call's count and mean percentage, not their sum.
            var vdi = new Meltazo.Calibration.Valrevia.Analysis.Vdi2617.Analysis.TemplateAnalysisService
            {
                Ap = 2, Kp = 0.01, Bp = 10, OriginPosition = 0,
                MeasurementUnit = Micrometres, TargetUnit = Units.FindUnit("millimetres", "UT_LENGTH")
            };
            vdi.Analyse(Interleaved(Create()), Channel);
            vdi.Analyse(Interleaved(Create()), Channel);
            Assert.Equal(1, vdi.TotalPointsOutside);
            Assert.Equal(8.333, Math.Round(vdi.PercentageMeanOut, 3));

            var iso = new Meltazo.Calibration.Analysis.Iso10360.Iso10360_GraphAnalysis
            {
                Ap = 2, Kp = 0.01, Bp = 10, OriginPosition = 0,
                MeasurementUnit = Micrometres, TargetUnit = Units.FindUnit("millimetres", "UT_LENGTH")
            };
            iso.Analyse(Interleaved(Create()), Channel);
            // Kept so that the second call can be compared with it.
            int first = iso.TotalOut;
            iso.Analyse(Interleaved(Create()), Channel);
            // A non-zero first count gives the equality below its meaning, since two zero counts
            // would match trivially.
            Assert.NotEqual(0, first);
            Assert.Equal(first, iso.TotalOut);
        }

        [Fact]
        public void Iso10360TemplateAnalysesATestWithNoValidReadingAtTheOrigin()
        {
            var test = Interleaved(Create());
            foreach (var run in test.TestDoc.Result.Runs)
                run.ChannelMeasurements[Channel][0].Value = new Meltazo.Calibration.Reading<Measurement>(run.ChannelMeasurements[Channel][0].Value.ValueOf, false);
            var iso = new Meltazo.Calibration.Analysis.Iso10360.Iso10360_GraphAnalysis
            {
                Ap = 2, Kp = 0.01, Bp = 10, OriginPosition = 0,
                MeasurementUnit = Micrometres, TargetUnit = Units.FindUnit("millimetres", "UT_LENGTH")
            };
            iso.Analyse(test, Channel);
            // Even without valid origin readings, the centre search still settles at -2 and no
            // reading lies outside.
            Assert.Equal(-2m, iso.TemplateCenter);
            Assert.Equal(0, iso.TotalOut);
        }

        [Fact]
        public void TheTestNotesAreReportedOverAnyLaterComment()
        {
            var test = Create();
            // Besides TestNotes, the comments hold a further entry under another key.
            test.TestDoc.Comments = new Dictionary<string, string> { { "TestNotes", "Notes" }, { "Operator", "Someone" } };

            // Only the value under TestNotes is returned; the Operator entry is not included.
            Assert.Equal("Notes", Meltazo.Calibration.Valrevia.Infrastructure.Library.ViewModels.ModuleTestNoteProvider.GetTestComments(test.TestDoc));
        }
    }
}
