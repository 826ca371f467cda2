/*
 * Checks the FFT against the plain DFT and against its own inverse, the rounding of
 * NearestPowerOfTwo, the windowed and the unbounded averagers, and the position of a two-joint
 * kinematic model.
 */
using System;
using Vallerix.Math;
using Vallerix.Math.Kinematics;
using Vallerix.Math.Statistics;
using Xunit;

namespace VallerixMath.Tests
{
    public class MathTests
    {
        [Fact]
        public void Fft_FindsCosineBinAndInverts()
        {
            int n = 8;
            double[] re = new double[n], im = new double[n];
            for (int i = 0; i < n; i++) re[i] = Math.Cos(2 * Math.PI * i / n);
            double[] orig = (double[])re.Clone();
            double[] dre = (double[])re.Clone(), dim = new double[n];

            FFT.FFT1D(1, 3, ref re, ref im);
            // The unscaled DFT of one full cosine period over 8 samples puts 4 in bins 1 and 7.
            // The expected 0.5 shows that the forward transform divides by n, and the inverse then
            // needs no scaling to give back the samples.
            Assert.Equal(0.5, new COMPLEX(re[1], im[1]).Magnitude(), 5);
            Assert.Equal(0.5, new COMPLEX(re[7], im[7]).Magnitude(), 5);
            Assert.Equal(0.0, new COMPLEX(re[2], im[2]).Magnitude(), 5);

            DFT.DFT1D(1, n, ref dre, ref dim);
            for (int i = 0; i < n; i++) Assert.Equal(dre[i], re[i], 9);

            FFT.FFT1D(-1, 3, ref re, ref im);
            for (int i = 0; i < n; i++) Assert.Equal(orig[i], re[i], 9);
        }

        [Theory]
        [InlineData(5, 4)]
        [InlineData(6, 8)]
        [InlineData(1024, 1024)]
        [InlineData(0, -1)]
        public void NearestPowerOfTwo(int value, int expected)
        {
            Assert.Equal(expected, FFT.NearestPowerOfTwo(value));
        }

        [Fact]
        public void MovingAverager_KeepsOnlyLatestValues()
        {
            MovingAverager m = new MovingAverager(3);
            // With a window of 3, the first value of 100 is dropped, leaving 2, 3 and 10. The
            // average is 5 and the spread is 10 - 2 = 8.
            foreach (double v in new[] { 100.0, 2, 3, 10 }) m.Add(v);
            Assert.Equal(3, m.Count);
            Assert.Equal(5.0, m.Average, 9);
            Assert.Equal(8.0, m.Spread, 9);
        }

        [Fact]
        public void Averager_AveragesAndSpreads()
        {
            Averager a = new Averager();
            a.Add(4);
            Assert.Equal(0.0, a.Spread());
            a.Add(2);
            // Add returns the running average (4 + 2 + 9) / 3 = 5, and the spread is 9 - 2 = 7; a
            // single value has a spread of 0.
            Assert.Equal(5.0, a.Add(9));
            Assert.Equal(7.0, a.Spread());
            a.Clear();
            Assert.Equal(0, a.Count);
        }

        [Fact]
        public void Model_ChainsJointsInOrder()
        {
            Model model = new Model();
            model.Joints.Add(0.0, Math.PI / 2, 10.0, 0.0);
            model.Joints.Add(0.0, 0.0, 5.0, 2.0);
            model.Compute();

            // Joint 1 has X axis (0, 1, 0) and offset (0, 5, 2), and the chain ends at (0, 15, 2),
            // whose y value the transform also holds at [1, 3].
            Assert.Equal(new[] { 0.0, 15.0, 2.0 }, Round(model.Position.ToArray()));
            Assert.Equal(new[] { 0.0, 1.0, 0.0 }, Round(model.Joints[1].X.ToArray()));
            Assert.Equal(new[] { 0.0, 5.0, 2.0 }, Round(model.Joints[1].Offset.ToArray()));
            // The joint's zeroed copy must leave the returned transform's translation alone.
            Assert.Equal(15.0, model.Transform[1, 3], 9);
        }

        private static double[] Round(double[] a)
        {
            // Rounding to 9 places absorbs floating-point error, so exact array comparison works,
            // and adding 0.0 turns a negative zero into positive zero.
            return Array.ConvertAll(a, v => Math.Round(v, 9) + 0.0);
        }
    }
}
