/*
 * Checks how a test's targets are laid out into a sequence and how trigger settings and target
 * totals are validated. Most tests go through the document service, which builds the test method,
 * its targets and the document. The ISO 10360 test drives a test method directly.
 */
using System;
using System.Linq;
using Meltazo.Calibration.Jalvifen.Models;
using Meltazo.Calibration.Jalvifen.Services;
using Microsoft.Practices.Prism.PubSubEvents;
using Xunit;

namespace Capture.Tests
{
    // Job 1: defining a test - targets from the template, the target sequence per run, trigger settings' validation.
    [Collection("Settings.Default")]
    public class TestDefinitionTests
    {
        private static TestDocumentService NewService()
        {
            return new TestDocumentService(new SoftwareInformationService(), new EventAggregator());
        }

        [Fact]
        public void LinearBidirectionalTestVisitsTargetsOutAndBackEachRun()
        {
            var service = NewService();
            service.TestMethod.NumberOfRuns = 2;
            service.TestMethod.IsBidirectional = true;
            // Four targets: 0, 0.1, 0.2 and 0.3.
            service.ModifyTargets(0, 0.3, 0.1, 4);
            service.CreateTestDocument();

            var sequence = service.TestMethod.TargetSequence;
            // 4 targets, out and back, over 2 runs: 4 × 2 × 2 = 16.
            Assert.Equal(16, sequence.Count);
            // Rounding to 6 decimals hides the floating-point error of the 0.1 steps.
            Assert.Equal(new[] { 0, 0.1, 0.2, 0.3, 0.3, 0.2, 0.1, 0 }, sequence.Take(8).Select(t => Math.Round(t.Value, 6)));
            Assert.All(sequence.Take(4), t => Assert.Equal(ApproachDirectionKind.Forward, t.ApproachDirection));
            Assert.All(sequence.Skip(4).Take(4), t => Assert.Equal(ApproachDirectionKind.Reverse, t.ApproachDirection));
            Assert.Equal(new[] { 0, 1 }, sequence.Select(t => t.RunIndex).Distinct());
            // Order numbers every entry across both runs, from 0 to 15.
            Assert.Equal(Enumerable.Range(0, 16), sequence.Select(t => t.Order));
        }

        [Fact]
        public void Iso10360ReturnsToTheFirstTargetAndRejectsBidirectionalOrUnknownKinds()
        {
            var method = new TestMethod(new[] { 0.0, 10.0, 20.0 }, 0.001) { NumberOfRuns = 1, TargetSequenceKind = "ISO-10360" };
            method.GenerateTargetSequence();
            // The first target is revisited before each later one: 0, 10, 0, 20.
            Assert.Equal(new[] { 0.0, 10.0, 0.0, 20.0 }, method.TargetSequence.Select(t => t.Value));

            method.IsBidirectional = true;
            Assert.Throws<NotSupportedException>(() => method.GenerateTargetSequence());

            method.TargetSequenceKind = "UserDefined";
            Assert.Throws<InvalidOperationException>(() => method.GenerateTargetSequence());
            // A failed generation leaves the sequence empty instead of keeping the previous
            // sequence.
            Assert.Empty(method.TargetSequence);
        }

        [Fact]
        public void TriggerSettingsOutOfRangeAreRejectedWithAMessage()
        {
            var service = NewService();
            Assert.True(service.Validate(0.1, "TriggerPeriod"));
            Assert.False(service.Validate(0.05, "TriggerPeriod"));
            // Only the failed check is recorded; the accepted one adds no error.
            Assert.Single(service.ValidationErrors);
            Assert.False(service.Validate(0.0, "TriggerWidth"));
            Assert.False(service.Validate(0.0, "TriggerStability"));
            Assert.False(service.Validate(-1.0, "TriggerDwell"));
            // Dwell accepts zero, unlike width and stability.
            Assert.True(service.Validate(0.0, "TriggerDwell"));

            // 11 targets x 2 directions x 500 runs = 11000 readings, above the 10000 allowed.
            Assert.True(service.ValidateTotalTargets(11, true, 400));
            Assert.False(service.ValidateTotalTargets(11, true, 500));
        }

        [Fact]
        public void NewDocumentTakesTheAxisExpansionCoefficient()
        {
            var service = NewService();
            service.CreateTestDocument();
            // The coefficient is nonzero, so the equality below shows that the value was copied,
            // not that both are defaults.
            Assert.NotEqual(0.0, service.Axis.MaterialExpansionCoefficient);
            Assert.Equal(service.Axis.MaterialExpansionCoefficient, service.Current.TestMethod.MaterialExpansionCoefficient);
        }
    }
}
