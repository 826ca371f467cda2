/*
 * Tests a time-based acquisition that takes samples one at a time, waits for a start trigger, and
 * keeps a pre-trigger window followed by a post-trigger window. It reports each stage through a
 * notification callback. The Acquire helper builds the trigger with TriggerFactory, starts with
 * log.Add so notifications collect in order, and then pushes the samples. Other tests cover the
 * factory's checks, the edge trigger's latching and a manual trigger request.
 */
using System;
using System.Collections.Generic;
using Meltazo.IO.Acquisition;
using Xunit;

namespace MeltazoIO.Tests
{
    public class AcquisitionTests
    {
        static AcquisitionDecorator Acquire(TriggerParams start, int pre, int post, List<AcquisitionNotification> log, params double[] samples)
        {
            // All settings are assigned in the initializer before Start, which the helper calls
            // next.
            var acquisition = new AcquisitionDecorator(1000, null)
            {
                AcquisitionKind = AcquisitionKind.TimeBased,
                StartTrigger = new TriggerFactory().CreateTrigger(start, null),
                PreTriggerLength = pre,
                PostTriggerLength = post,
            };
            acquisition.Start(log.Add);
            foreach (var sample in samples)
                acquisition.Process(sample);
            return acquisition;
        }

        [Fact]
        public void RisingEdgeCapturesPreAndPostTriggerSamples()
        {
            var log = new List<AcquisitionNotification>();
            var start = new TriggerParams { Source = TriggerSource.Value, Kind = TriggerKind.EdgeRising, Level = 1.0 };
            // Worked case with a rising edge at level 1.0. The trigger fires on 1.0; the two
            // samples before it (0.2, 0.5) form the pre-trigger window; 1.0, 2.0 and 3.0 fill the
            // three post-trigger slots. The trailing 4.0 arrives after completion and is not
            // recorded.
            var acquisition = Acquire(start, 2, 3, log, 0.0, 0.2, 0.5, 1.0, 2.0, 3.0, 4.0);

            Assert.Equal(new[] { AcquisitionNotification.Started, AcquisitionNotification.PreTriggerCaptured, AcquisitionNotification.Triggered, AcquisitionNotification.Completed }, log.ToArray());
            var record = new double[5];
            // The return value is the number of samples copied, here the full 5.
            Assert.Equal(5, acquisition.Read(record, 0, 0, 5));
            Assert.Equal(new[] { 0.2, 0.5, 1.0, 2.0, 3.0 }, record);   // last two pre-trigger samples, then post
            Assert.False(acquisition.IsBusy);
        }

        [Fact]
        public void AbsoluteDeviationTriggerFiresOnDistanceFromTarget()
        {
            var log = new List<AcquisitionNotification>();
            var start = new TriggerParams { Source = TriggerSource.AbsoluteDeviation, Kind = TriggerKind.LevelHigherThan, Level = 1.0, Target = 5.0 };
            // Distances from target 5.0 are 0.5, 0.8, 1.5 and 2.0. The first one above level 1.0
            // is at 3.5, so with no pre-trigger window the record is 3.5 and 7.0.
            var acquisition = Acquire(start, 0, 2, log, 5.5, 4.2, 3.5, 7.0);

            var record = new double[2];
            acquisition.Read(record, 0, 0, 2);
            Assert.Equal(new[] { 3.5, 7.0 }, record);
            // The params object passed in is changed in place, so reusing it later gives a
            // different source.
            Assert.Equal(TriggerSource.AbsoluteValue, start.Source);   // the factory rewrites the source
        }

        [Fact]
        public void TriggerThatNeverFiresLeavesAcquisitionBusyUntilCanceled()
        {
            var log = new List<AcquisitionNotification>();
            var start = new TriggerParams { Source = TriggerSource.Value, Kind = TriggerKind.LevelHigherThan, Level = 10.0 };
            // None of these fires a trigger with LevelHigherThan 10. The value 10.0 only equals
            // the level, NaN does not qualify, and 9.9 is below.
            var acquisition = Acquire(start, 1, 2, log, 1.0, 10.0, double.NaN, 9.9);

            Assert.True(acquisition.IsBusy);
            Assert.Equal(0, acquisition.PostTriggerCount);
            // Start refuses to run again while an acquisition is still busy.
            Assert.Throws<InvalidOperationException>(() => acquisition.Start(null));
            acquisition.Cancel();
            Assert.True(acquisition.Canceled);
            Assert.Equal(AcquisitionNotification.Canceled, log[log.Count - 1]);
        }

        [Fact]
        public void FactoryAndTriggerRules()
        {
            var factory = new TriggerFactory();
            // Null params give no trigger rather than an exception.
            Assert.Null(factory.CreateTrigger(null, null));
            Assert.Throws<NotSupportedException>(() => factory.CreateTrigger(new TriggerParams { Source = TriggerSource.TPin }, null));
            // An edge kind is rejected for an absolute-value source.
            Assert.Throws<ArgumentException>(() => factory.CreateTrigger(new TriggerParams { Source = TriggerSource.AbsoluteValue, Kind = TriggerKind.EdgeRising }, null));
            // A negative level is rejected for the absolute level trigger.
            Assert.Throws<ArgumentOutOfRangeException>(() => new AbsLevelTrigger(TriggerLevelKind.Above, -1.0));

            ITrigger fired = null;
            // The callback receives the trigger that fired, which the Assert.Same below checks.
            var edge = new EdgeTrigger(TriggerSlopeKind.Either, 1.0, true, t => fired = t);
            edge.Arm();
            Assert.False(edge.IsTriggerDetected(2.0));   // needs two samples
            Assert.True(edge.IsTriggerDetected(0.5));    // falling crossing counts for Either
            Assert.True(edge.IsTriggerDetected(0.0));    // latched until re-armed
            Assert.Same(edge, fired);

            var request = new Trigger();
            request.RequestTrigger();
            request.Arm();                               // a request before arming is dropped
            Assert.False(request.IsTriggerDetected(1.0));
        }
    }
}
