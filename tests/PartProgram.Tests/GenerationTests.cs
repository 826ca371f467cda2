/*
 * Drives CartoPartProgramGenerationService with the shipped Fanuc 30i controller map and checks
 * both the intermediate code it produces and the controller program translated from it. The
 * constructor and UseMaps set the process-wide ControllerSet instance. That is why parallel test
 * runs are disabled for the assembly, since other test classes call UseMaps too. Input builds a
 * one-run X-axis request with overrun 1, dwell 2 and id 7, which each test adjusts, and Generate
 * returns both texts from a single service call. The tests cover the four sequence kinds, sign
 * detection under a German culture, multi-run loops, inches with a warning, and the inputs that
 * must be refused before any code is written.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Threading;
using CartoModule;
using Meltazo.Calibration.Tamhini.IntermediateCode;
using Meltazo.Calibration.Tamhini.Model;
using Xunit;

// The controller set is one shared instance; tests that point it at other maps must not overlap.
[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace PartProgram.Tests
{
    public class GenerationTests
    {
        /// <summary>
        /// Path of the shipped map beside the test binaries. HostTests and TranslationTests use it
        /// too.
        /// </summary>
        internal static readonly string ShippedMap = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Controllers", "Fanuc30i.json");

        /// <summary>
        /// xUnit builds a new instance for each test, so every test starts from the shipped map
        /// alone even if an earlier one added other maps.
        /// </summary>
        public GenerationTests()
        {
            UseMaps(ShippedMap);
        }

        internal static void UseMaps(params string[] files)
        {
            ControllerSet.Instance.TestMode = true;
            // The whole list is replaced, so passing two files loads a second map beside the
            // shipped one.
            ControllerSet.Instance.ControllerSetList = files;
        }

        internal static PartProgramInput Input(TargetSequenceKind kind, params double[] targets)
        {
            return new PartProgramInput { TargetSequenceKind = kind, AxisUnderTest = "X", NumberOfRuns = 1, Overrun = 1, Dwell = 2, PartProgramId = "7", TargetPositions = targets.ToList() };
        }

        private static string Generate(PartProgramInput input, out string intermediate)
        {
            var service = new CartoPartProgramGenerationService();
            // The mapper is chosen by controller name, which must match the name in a loaded map.
            string program = service.GenerateProgram(input, new InstructionSetMapper("Fanuc 30i"));
            // IntermediateCode is read after GenerateProgram and is left null when generation is
            // refused.
            intermediate = service.IntermediateCode;
            return program;
        }

        /// <summary>
        /// Each string lists the X positions in emitted order. For Linear bidirectional with
        /// targets 0, 10 and 20 and overrun 1, the axis goes to 0, overruns to -1, returns to 0,
        /// goes out through 10 and 20, overruns to 21, and comes back through 20 and 10 to 0.
        /// </summary>
        [Theory]
        [InlineData(TargetSequenceKind.Linear, true, "0 -1 0 10 20 21 20 10 0")]
        [InlineData(TargetSequenceKind.Pilgrim, false, "0 -1 0 -1 10 0 20")]
        [InlineData(TargetSequenceKind.Pendulum, true, "0 -1 0 1 0 10 11 10 20 21 20")]
        [InlineData(TargetSequenceKind.Iso10360, false, "0 -1 0 10 -1 0 20")]
        public void EachSequenceKindEmitsItsMovesAndTranslatesThem(TargetSequenceKind kind, bool bidirectional, string moves)
        {
            var input = Input(kind, 0, 10, 20);
            input.IsBidirectional = bidirectional;

            string program = Generate(input, out string intermediate);

            // The same sequence is read from the move_linear calls and from the G01 lines, which
            // shows translation neither drops nor reorders moves.
            var emitted = Regex.Matches(intermediate, @"move_linear\(X, (-?[\d.]+)\)").Cast<Match>().Select(m => m.Groups[1].Value);
            Assert.Equal(moves, string.Join(" ", emitted));
            var translated = Regex.Matches(program, @"G01 X(-?[\d.]+)").Cast<Match>().Select(m => m.Groups[1].Value);
            Assert.Equal(moves, string.Join(" ", translated));
            // Every program opens with the same preamble using \r\n line ends, with O followed by
            // the id. In inches G21 becomes G20, as a later test shows.
            Assert.StartsWith("%\r\nO7\r\nG01\r\nG21\r\nG94\r\nG90\r\nF1000\r\n", program);
            Assert.EndsWith("M30\r\n%\r\n", program);
        }

        [Fact]
        public void Xm60SignDetectionJogsEachAxisBothWaysInInvariantCulture()
        {
            var input = Input(TargetSequenceKind.Linear, 0, 10);
            input.IncludeAutomaticSignDetection = true;
            input.SignDetectionAxes = new List<string> { "X", "Y" };
            string program = Generate(input, out _);
            // Sign detection jogs each axis incrementally (G91) by +0.15 and then -0.15 with a 0.5
            // s dwell after each jog, then returns to absolute mode (G90) and dwells 1 s.
            Assert.Contains("G91 G01 Y0.15\r\nG04 X0.5\r\nG91 G01 Y-0.15\r\nG04 X0.5\r\nG90\r\nG04 X1\r\n", program);

            // The templates write numbers in the invariant culture whatever the thread's culture.
            Thread.CurrentThread.CurrentCulture = new CultureInfo("de-DE");
            // The finally block sets the thread back to the invariant culture, so later tests on
            // this thread do not write commas.
            try
            {
                // Under de-DE a culture-sensitive format would write 0,15. The asserted 0.15 shows
                // the templates format numbers invariantly.
                Generate(input, out string intermediate);
                Assert.Contains("move_linear_incremental(X, 0.15)\r\ndwell_s(0.5)\r\nmove_linear_incremental(X, -0.15)", intermediate);
                // The four-space indent is part of the template output.
                Assert.Contains("move_linear_incremental(Y, -0.15)\r\ndwell_s(0.5)\r\n    set_movement_type_absolute\r\ndwell_s(1)", intermediate);
            }
            finally
            {
                Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture;
            }
        }

        [Fact]
        public void SeveralRunsLoopBackToTheLabelLine()
        {
            var input = Input(TargetSequenceKind.Linear, 0, 10);
            input.NumberOfRuns = 3;

            string program = Generate(input, out _);

            // #101 counts runs and #102 holds the run count. The counter is incremented after each
            // pass and jumps back to N120 while it is below #102, so with 3 runs it goes 1, 2,
            // then 3, where it falls through to M30.
            Assert.Contains("#101=0\r\n#102=3\r\nN120 (start multiple run loop)\r\nG01 X-1\r\n", program);
            Assert.Contains("#101=#101+1\r\nIF [#101 LT #102] GOTO 120\r\nM30", program);
        }

        [Fact]
        public void WarningInchesAndDescendingTargetsShapeTheProgram()
        {
            var input = Input(TargetSequenceKind.Linear, 20, 10);
            input.IncludeWarningText = true;
            input.PartProgramUnit = TargetUnit.Inches;

            string program = Generate(input, out string intermediate);

            Assert.Contains("set_part_program_id(7)\r\n// WARNING!\r\n", intermediate);
            Assert.Contains("(WARNING!)\r\n", program);
            Assert.Contains("G20\r\n", program);
            Assert.DoesNotContain("G21", program);
            // Descending targets are approached from above: 20 + overrun.
            Assert.Contains("M00\r\nG01 X21\r\n", program);
        }

        /// <summary>
        /// Each row breaks one rule: no targets, zero runs, an empty axis, zero runs for Pendulum,
        /// a single Iso10360 target, a bidirectional Iso10360 request, and the undefined kind 9.
        /// </summary>
        [Theory]
        [InlineData(TargetSequenceKind.Linear, 1, false, "X")]
        [InlineData(TargetSequenceKind.Linear, 0, false, "X", 1.0)]
        [InlineData(TargetSequenceKind.Pilgrim, 1, false, "", 1.0)]
        [InlineData(TargetSequenceKind.Pendulum, 0, false, "X", 1.0)]
        [InlineData(TargetSequenceKind.Iso10360, 1, false, "X", 1.0)]
        [InlineData(TargetSequenceKind.Iso10360, 1, true, "X", 1.0, 2.0)]
        [InlineData((TargetSequenceKind)9, 1, false, "X", 1.0)]
        public void InvalidSpecificationsAreRefusedBeforeGeneration(TargetSequenceKind kind, int runs, bool bidirectional, string axis, params double[] targets)
        {
            var input = Input(kind, targets);
            input.NumberOfRuns = runs;
            input.IsBidirectional = bidirectional;
            input.AxisUnderTest = axis;
            var service = new CartoPartProgramGenerationService();

            Assert.Throws<InvalidOperationException>(() => service.GenerateProgram(input, new InstructionSetMapper("Fanuc 30i")));
            // A null IntermediateCode shows the request is refused before any intermediate code is
            // produced.
            Assert.Null(service.IntermediateCode);
        }
    }
}
