/*
 * Runs the accuracy analysis services over a synthetic test and checks their named results.
 * Analyse feeds SyntheticTest.Create() and its channel to a service. AssertResults then compares
 * key/value pairs against AnalysisResult.Results within 1e-9. The member-data theory passes each
 * listed standard's service as the ISO 230-2 service type, and expects the same key results with
 * its own name and year. The ISO 230-6 tests give ResultCalculator several diagonal tests and
 * expect the worst case across them.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Entities;
using Meltazo.Calibration.Valrevia.Infrastructure.Library.Services;
using Meltazo.Calibration.Valrevia.Infrastructure.Services;
using Meltazo.Calibration.Valrevia.Iso230.Part2.ViewModels;
using Meltazo.Calibration.Valrevia.Iso230.Part6.Analysis;
using Meltazo.Calibration.Valrevia.Iso230_2_2014;
using Meltazo.Calibration.Valrevia.Model.Analysis;
using Xunit;
using Iso230Service = Meltazo.Calibration.Valrevia.Iso230.Part2.Analysis.AnalysisService;

namespace AnalysisIso230.Tests
{
    public class AnalysisTests
    {
        /// <summary>
        /// √2 appears in every expected accuracy and repeatability value.
        /// </summary>
        private static readonly double R2 = Math.Sqrt(2);
        private static readonly IStringService Strings = new LocalisedResourceService();

        private static double Value(Iso230Service service, string key)
        {
            return service.AnalysisResult.Results[key].Value.Quantity;
        }

        /// <summary>
        /// Arguments alternate key, then expected value. A failed check reports the key and its
        /// actual value.
        /// </summary>
        private static void AssertResults(Iso230Service s, params object[] keysAndValues)
        {
            for (int i = 0; i < keysAndValues.Length; i += 2)
            {
                Assert.True(Math.Abs((double)keysAndValues[i + 1] - Value(s, (string)keysAndValues[i])) < 1e-9, (string)keysAndValues[i] + " = " + Value(s, (string)keysAndValues[i]));
            }
        }

        private static Iso230Service Analyse(Iso230Service service)
        {
            // The service is changed in place and returned, so the call can wrap a constructor.
            service.Analyse(SyntheticTest.Create(), SyntheticTest.Channel);
            return service;
        }

        [Fact]
        public void Iso230_2_GivesAccuracySystematicDeviationRepeatabilityAndReversal()
        {
            var s = Analyse(new Iso230Service(Strings));

            Assert.Equal("ISO 230-2 1997", s.Name + " " + s.Year);
            // With factor 2, each 4√2 term is 2 × 2 × √2. SysDevE + = 5 − 2 = 3 comes from the
            // forward means 2, 3, 5.
            AssertResults(s, "OverallAccuracy +", 1 + 4 * R2, "OverallAccuracy -", 3 + 4 * R2, "OverallAccuracy", 3 + 4 * R2,
                "SysDevE +", 3.0, "SysDevE -", 3.0, "SysDevE", 5.0, "MeanDeviation", 3.0,
                "RepeatabilityR +", 4 * R2, "RepeatabilityR -", 4 * R2, "RepeatabilityR", 2 + 4 * R2,
                "LblReversal", 3.0, "MeanReversal", 7 / 3.0);
            // MaxTargetNumber is the target index where the result occurs. The reversals 2, 3, 2
            // peak at index 1, giving LblReversal 3 and MeanReversal (2+3+2)/3 = 7/3.
            Assert.Equal(0, ((AnalysisFeature)s.AnalysisResult.Results["RepeatabilityR"]).MaxTargetNumber);
            Assert.Equal(1, ((AnalysisFeature)s.AnalysisResult.Results["LblReversal"]).MaxTargetNumber);
            Assert.Equal(new[] { 2.0, 3, 5 }, s.ForwardMeanDeviations.Select(m => m.Quantity));
            Assert.Equal(new[] { 2.0, 3, 2 }, s.Series["Reversals"].Select(m => m.Quantity));
        }

        [Fact]
        public void Iso230_2_1988_UsesThreeStandardDeviations()
        {
            // The 1988 module sets the factor 3 on its service before it analyses.
            var s = new Meltazo.Calibration.Valrevia.Iso230.Part2.V1988.Analysis.AnalysisService(Strings) { StandardDeviationFactor = 3 };
            Analyse(s);

            Assert.Equal(1988, s.Year);
            // Factor 3 turns each 4√2 term into 6√2, while SysDevE stays 5 and LblReversal stays
            // 3.
            AssertResults(s, "OverallAccuracy +", 1 + 6 * R2, "OverallAccuracy", 3 + 6 * R2, "SysDevE", 5.0,
                "RepeatabilityR +", 6 * R2, "RepeatabilityR", 2 + 6 * R2, "LblReversal", 3.0, "MeanReversal", 7 / 3.0);
        }

        public static IEnumerable<object[]> Standards()
        {
            yield return new object[] { new Meltazo.Calibration.Valrevia.Iso230.Part2.V2006.AnalysisService(Strings), "ISO 230-2", 2006 };
            yield return new object[] { new AnalysisServiceIso2014(Strings), "ISO 230-2", 2014 };
            // Some expected names end in a space. After the joining space, the compared string
            // then has two spaces before the year.
            yield return new object[] { new Meltazo.Calibration.Valrevia.Jis6190.Part2.V2008.AnalysisService(Strings), "JIS B 6190-2 ", 2008 };
            yield return new object[] { new Meltazo.Calibration.Valrevia.Jis6192.AnalysisService(Strings), "JIS B 6192 ", 1999 };
            yield return new object[] { new Analysis.GB17421_2.GB_17421_2_AnalysisService(Strings), "GB 17421.2 Analysis", 2000 };
            yield return new object[] { new Meltazo.Calibration.Valrevia.Asme554.V2005.Analysis.AnalysisService(Strings), "ASME B5.54", 2005 };
            yield return new object[] { new Meltazo.Calibration.Valrevia.Iso230.Part6.AnalysisService(Strings), "ISO 230-6", 2002 };
        }

        [Theory]
        [MemberData(nameof(Standards))]
        public void EachStandardAnalysesWithTheIso230_2Rules(Iso230Service service, string name, int year)
        {
            Analyse(service);

            // Name and year are compared as one joined string.
            Assert.Equal(name + " " + year, service.Name + " " + service.Year);
            AssertResults(service, "OverallAccuracy", 3 + 4 * R2, "SysDevE", 5.0, "RepeatabilityR", 2 + 4 * R2, "LblReversal", 3.0);
        }

        [Fact]
        public void Iso230_6_TakesTheWorstCaseAcrossDiagonals()
        {
            var face = new DiagonalTestInfo(SyntheticTest.Create(name: "Face")) { DiagonalName = "Face XY" };
            // Body: the forward runs read 0, 9, 1 twice and the reverse runs read zero, so the
            // reversal at the middle target is 9.
            var body = new DiagonalTestInfo(SyntheticTest.Create(new[] { new[] { 0.0, 9, 1 }, new[] { 0.0, 9, 1 } }, new[] { new[] { 0.0, 0, 0 }, new[] { 0.0, 0, 0 } }, "Body")) { DiagonalName = "Body PPP" };
            var calculator = new ResultCalculator(new List<DiagonalTestInfo> { face, body }, Strings);

            calculator.ComputeMaxResults();

            // The services keep the order of the diagonals in the list.
            Assert.Equal(new[] { "Face XY", "Body PPP" }, calculator.AnalysisServices.Select(a => a.DiagonalName));
            Assert.Equal(9.0, calculator.MaxStandardDeviation.Value.Quantity, 9);
            Assert.Equal(9.0, calculator.MaxReversal.Value.Quantity, 9);
        }

        [Fact]
        public void Iso230_6_TakesTheWorstCaseOfTheDiagonalsLeftAfterOneIsRemoved()
        {
            var face = new DiagonalTestInfo(SyntheticTest.Create(name: "Face")) { DiagonalName = "Face XY" };
            var body = new DiagonalTestInfo(SyntheticTest.Create(new[] { new[] { 0.0, 9, 1 }, new[] { 0.0, 9, 1 } }, new[] { new[] { 0.0, 0, 0 }, new[] { 0.0, 0, 0 } }, "Body")) { DiagonalName = "Body PPP" };
            var diagonals = new List<DiagonalTestInfo> { face, body };
            var calculator = new ResultCalculator(diagonals, Strings);
            calculator.ComputeMaxResults();

            // The calculator reads the caller's list again: only the face diagonal is left.
            diagonals.Remove(body);
            calculator.ComputeMaxResults();

            // Both maxima now come from the face diagonal alone. Its reversal of 3 matches the
            // synthetic test's largest reversal.
            Assert.Equal(5.0, calculator.MaxStandardDeviation.Value.Quantity, 9);
            Assert.Equal(3.0, calculator.MaxReversal.Value.Quantity, 9);
        }

        [Fact]
        public void AForwardOnlyTestReportsNoSpanForTheMissingDirections()
        {
            // Forward runs only: the reverse and bidirectional extremes are never set, so their
            // spans are 0 (not negative infinity); the forward means 2, 3, 5 give E+ = E = 3.
            var iso1988 = new Meltazo.Calibration.Valrevia.Iso230.Part2.V1988.Analysis.AnalysisService(Strings) { StandardDeviationFactor = 3 };
            foreach (var s in new[] { new Iso230Service(Strings), iso1988 })
            {
                // An empty reverse array gives a test with forward runs only.
                s.Analyse(SyntheticTest.Create(reverse: new double[0][]), SyntheticTest.Channel);
                AssertResults(s, "SysDevE +", 3.0, "SysDevE -", 0.0, "SysDevE", 3.0, "MeanDeviation", 0.0, "OverallAccuracy -", 0.0);
            }
        }
    }
}
