using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using Meltazo.Calibration;
using Meltazo.Calibration.UnitService;
using Meltazo.Calibration.UnitService.Interface;
using Meltazo.Calibration.Valrevia.Model.Constants;
using Meltazo.Calibration.Valrevia.Model.Library;
using Meltazo.Calibration.Valrevia.Model.Test;

namespace AnalysisIso230.Tests
{
    /// <summary>
    /// The shared synthetic linear test of the ISO 230-2 family: targets 0, 100, 200 mm, two runs
    /// each way, deviations in micrometres (forward and reverse readings per target below).
    /// Hand calculation (s with n - 1, factor 2): means + 2, 3, 5 and - 0, 0, 3; s+ = √2, √2, 0;
    /// s- = √2, 0, √2. A+ = (3 + 2√2) - (2 - 2√2) = 1 + 4√2; A- = A = (3 + 2√2) - (0 - 2√2) = 3 + 4√2;
    /// E+ = 3, E- = 3, E = 5 - 0 = 5; R+ = R- = 4√2; R = 2√2 + 2√2 + |2| = 2 + 4√2 at target 0;
    /// reversals 2, 3, 2: B = 3 at target 1, mean reversal 7/3; range of bidirectional means 1, 1.5, 4: 3.
    /// </summary>
    public static class SyntheticTest
    {
        public const string Channel = "Linear";
        public static readonly double[][] Forward = { new[] { 1.0, 2, 5 }, new[] { 3.0, 4, 5 } };
        public static readonly double[][] Reverse = { new[] { -1.0, 0, 2 }, new[] { 1.0, 0, 4 } };

        public static readonly XmlUnitService Units = LoadUnits();

        private static XmlUnitService LoadUnits()
        {
            // The unit catalogue is read from the program folder, as the analysis program does.
            Directory.SetCurrentDirectory(AppDomain.CurrentDomain.BaseDirectory);
            return new XmlUnitService(new CurrentLocaleSettings());
        }

        public static IUnit Micrometres { get { return Units.FindUnit("micrometres", "UT_LENGTH"); } }

        public static AnalysisTestDocument Create(double[][] forward = null, double[][] reverse = null, string name = "Synthetic")
        {
            forward = forward ?? Forward;
            reverse = reverse ?? Reverse;
            IUnit mm = Units.FindUnit("millimetres", "UT_LENGTH");
            var targets = new[] { 0.0, 100, 200 };
            var test = new AnalysisTestDocument(Guid.NewGuid(), name);
            var doc = test.TestDoc;
            doc.Method.TargetInfo = new TargetInfo(targets, mm)
            {
                IsBidirectional = reverse.Length > 0,
                NumberOfRuns = Math.Max(forward.Length, reverse.Length)
            };
            doc.Channels.Add(Channel, new ChannelInfo(Channel, "Linear", Micrometres) { DisplayName = Channel });
            int number = 0;
            var runs = forward.Select(d => Tuple.Create(ApproachDirectionKind.Forward, d))
                .Concat(reverse.Select(d => Tuple.Create(ApproachDirectionKind.Reverse, d)));
            foreach (var r in runs)
            {
                var run = new TestRun(mm) { ApproachDirection = r.Item1, Number = ++number };
                run.NominalTargets = new MeasurementCollection(targets, mm);
                run.ChannelMeasurements = new Dictionary<string, List<ChannelReading>>
                {
                    { Channel, r.Item2.Select(v => new ChannelReading { Value = new Reading<Measurement>(new Measurement(v, Micrometres), true) }).ToList() }
                };
                doc.Result.Runs.Add(run);
            }

            return test;
        }
    }
}
