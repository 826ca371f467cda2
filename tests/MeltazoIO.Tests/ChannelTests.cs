/*
 * Tests channel filters and decorators that each take one double per Process call. A container
 * applies its list of filters in order, and a combo runs every sample through all of its filters
 * but returns the selected filter's output. It also covers the datum, downsampling, readout,
 * boxcar, EWMA, threshold-crossing and differentiator stages. Several cases check how NaN and
 * infinity pass through, and that windowed filters return NaN until their window is full.
 */
using System;
using System.Collections.Generic;
using Meltazo.IO.ChannelDecorators;
using Meltazo.IO.ChannelFilters;
using Xunit;

namespace MeltazoIO.Tests
{
    public class ChannelTests
    {
        [Fact]
        public void FilterChainAppliesEachKindInOrder()
        {
            // Kept in a variable so the NaN check at the end can run this stage on its own.
            var expansion = new MaterialExpansionCompensator(0.5) { Temperature = 24 };   // -2
            var chain = new ContainerChannelFilter(new List<ChannelFilter>
            {
                new Linearizer(new[] { 1.0, 2.0 }),           // 1 + 2x
                new OffsetApplicator(0.5),
                expansion,
                new SelfHeatingCompensator(0.25) { Temperature = 24 },  // +1
                new PresetFilter(10, true),                   // -(x + 10)
                new Inverter(true),
            }, true);

            // Index 1 selects the chain's output, but the accumulator still processes every sample
            // too.
            var combo = new ComboFilter(new ChannelFilter[] { new AccumulatorFilter(true), chain }, 1);

            // Worked value for 3.0: 1 + 2·3 = 7, then +0.5 = 7.5, −2 = 5.5, +1 = 6.5, preset gives
            // −16.5, and the inverter gives 16.5. The compare is to 9 decimal places.
            Assert.Equal(16.5, combo.Process(3.0), 9);   // -(-((7 + 0.5 - 2 + 1) + 10))
            combo.SelectedIndex = 0;
            Assert.Equal(6.0, combo.Process(3.0));   // the accumulator saw both samples
            // There are two filters, so the valid indexes are 0 and 1.
            Assert.Throws<ArgumentOutOfRangeException>(() => combo.SelectedIndex = 2);
            Assert.True(double.IsNaN(expansion.Process(double.NaN)));
        }

        [Fact]
        public void DecoratorsDatumDownsampleAndSmooth()
        {
            var seen = new List<double>();
            var accumulator = new AccumulatorFilter(true);
            var dro = new BasicDroDecorator(2, seen.Add, accumulator);
            var datum = new DatumDecorator(new DownsamplingDecorator(2, dro));
            // After the reset, the first sample, 5.0, becomes the datum. Each output is the input
            // minus 5.0, so 7.5 gives 2.5 and 9.0 gives 4.0.
            datum.ResetFilter();

            double[] outputs = { datum.Process(5.0), datum.Process(7.5), datum.Process(double.NaN), datum.Process(9.0) };

            // double.Equals treats NaN as equal to NaN, so the array compare accepts the NaN slot.
            Assert.Equal(new[] { 0.0, 2.5, double.NaN, 4.0 }, outputs);
            // Downsampling passed values 1 and 3 (0.0 and NaN) on; the DRO fired on the second.
            Assert.Equal(new[] { 0.0 }, seen);
            Assert.Equal(5.0, datum.Value);
            // A factor of 0 is rejected.
            Assert.Throws<ArgumentException>(() => new DownsamplingDecorator(0, accumulator));
        }

        [Fact]
        public void BoxcarAveragesAndRefillsAfterGrowing()
        {
            var boxcar = new BoxcarDecorator(3, new OffsetApplicator());
            // After the reset, the first sample fills all three slots of the window.
            boxcar.ResetFilter();

            Assert.Equal(3.0, boxcar.Process(3.0));          // seeds the history
            Assert.Equal(4.0, boxcar.Process(6.0));          // (3 + 3 + 6) / 3
            // The infinite sample is returned as is but not stored, because the next mean uses 3,
            // 6, 6.
            Assert.True(double.IsInfinity(boxcar.Process(double.PositiveInfinity)));
            Assert.Equal(5.0, boxcar.Process(6.0));          // (3 + 6 + 6) / 3
            Assert.False(boxcar.IsResetPending);

            var filter = new BoxcarFilter(2);
            filter.ResetFilter();
            filter.Process(1.0);
            // Growing the window from 2 to 4 makes the filter refill: it returns NaN and reports a
            // pending reset until the window is full.
            filter.Size = 4;
            Assert.True(double.IsNaN(filter.Process(3.0)));   // window of 4 not yet filled
            Assert.True(filter.IsResetPending);
            // The mean of 1, 1, 3, 1 is 6 / 4 = 1.5.
            Assert.Equal(1.5, filter.Process(1.0));           // 1 1 3 1
            Assert.Throws<ArgumentOutOfRangeException>(() => new BoxcarFilter(0));
        }

        [Fact]
        public void EwmaAndThresholdSkipNaN()
        {
            var ewma = new EwmaFilter(0, 1000);    // response time 0: alpha 1
            ewma.Process(4.0);
            // A NaN sample returns NaN but leaves the stored Value at 4.0, so the next sample
            // builds on 4.0. With alpha 1 the output is just the new sample, 8.0.
            Assert.True(double.IsNaN(ewma.Process(double.NaN)));
            Assert.Equal(4.0, ewma.Value);
            Assert.Equal(8.0, ewma.Process(8.0));

            var threshold = new ThresholdCrossingFilter(1.0);
            foreach (var v in new[] { 0.5, 2.0, double.NaN, 3.0 })
                threshold.Process(v);
            Assert.Equal(2, threshold.ThresholdCrossings);
        }

        [Fact]
        public void DifferentiatorDerivesOverItsWindow()
        {
            // With the first argument 1 the window is 3 samples, and 10.0 is the sample rate in
            // Hz.
            var velocity = new Differentiator(1, 10.0, DifferentiationKind.Velocity);
            Assert.True(double.IsNaN(velocity.Process(0.0)));      // window of 3 not yet full
            Assert.True(double.IsNaN(velocity.Process(1.0)));
            // Slope 1 per sample × 10 samples per second = 10. The slope is constant, so
            // Acceleration is 0.
            Assert.Equal(10.0, velocity.Process(2.0));              // 1 per sample at 10 Hz
            Assert.Equal(0.0, velocity.Acceleration);
            Assert.False(velocity.IsResetPending);

            // A half-width of 0 is rejected, as is an undefined DifferentiationKind value below.
            Assert.Throws<ArgumentOutOfRangeException>(() => new Differentiator(0, 10.0));
            Assert.Throws<ArgumentOutOfRangeException>(() => velocity.OutputKind = (DifferentiationKind)7);
        }
    }
}
