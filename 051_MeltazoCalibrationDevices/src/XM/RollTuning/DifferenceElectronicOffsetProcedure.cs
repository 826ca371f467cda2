using Meltazo.IO.Usb;
using System;
using System.Linq;
using System.Threading.Tasks;
using System.Threading;
using Meltazo.IO;
using System.Diagnostics;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Devices.XM.RollTuning
{
    /// <summary>
    /// This procedure must be executed before commencing the tuning procedure.
    /// Resets the DEO and calculates the difference electronic offset, the DEO is
    /// removed form constant during the tuning procedure. The noise level is also 
    /// calculated during execution of this procedure.
    /// </summary>
    public class DifferenceElectronicOffsetProcedure 
    {
        /// <summary>
        /// Mean RollDifference over the sampled packets, in raw counts.
        /// </summary>
        double m_differenceElectronicOffset;
        double m_rollStandardDeviation;
        IXM60RollProxy m_xm60;
        RollCalibrator m_rollCalibrator;
        RollSample[] m_packets;

        /// <summary>
        /// Initializes a new instance of the <see cref="DifferenceElectronicOffsetProcedure"/> class.
        /// </summary>
        /// <param name="proxy">The proxy.</param>
        /// <param name="rollCalibrator">The roll calibrator.</param>
        public DifferenceElectronicOffsetProcedure(IXM60RollProxy proxy, RollCalibrator rollCalibrator)
        {
            Guard.ArgumentNotNull(proxy, "proxy");
            Guard.ArgumentNotNull(rollCalibrator, "rollCalibrator");

            m_xm60 = proxy;
            m_rollCalibrator = rollCalibrator;
        }

        /// <summary>
        /// Gets the difference electronic offset.
        /// </summary>
        public double DifferenceElectronicOffset
        {
            get { return m_differenceElectronicOffset; }
        }
        
        /// <summary>
        /// Gets the roll noise level.
        /// </summary>
        public double RollNoiseLevel
        {
            get { return m_rollStandardDeviation; }
        }

        /// <summary>
        /// Performs the difference electronic offset.
        /// </summary>
        /// <param name="numberOfSamples">The number of samples.</param>
        /// <param name="noiseAveragingWindowSize">Size of the noise averaging window.</param>
        /// <param name="token">The token.</param>
        /// <returns></returns>
        public async Task<double> PerformDifferenceElectronicOffsetAsync(int numberOfSamples,
                                                                         int noiseAveragingWindowSize,
                                                                         CancellationToken token)
        {
            Trace.WriteLine("Performing DEO");

            // Discards stale packets first so the offset is measured with the current diode
            // settings.
            await TaskExtensions.ConfigureAwaitWithDefault(m_xm60.RestartStream(token));

            m_packets = await TaskExtensions.ConfigureAwaitWithDefault(m_xm60.ReadReceiverStreamAsync(numberOfSamples, token));
            TracePackets(m_packets);
            // Average difference electronic offset
            m_differenceElectronicOffset = 0;
            
            foreach (RollSample receiverPacket in m_packets)
            {
                m_differenceElectronicOffset += receiverPacket.RollDifference;
            }
            // Divides by the requested count, not m_packets.Length; a read completes with exactly
            // the requested count, and zero gives NaN.
            m_differenceElectronicOffset /= numberOfSamples;                
            // Depends on the offset set just above, because calibrated roll subtracts it.
            CalculateNoiseLevel(noiseAveragingWindowSize);
            return m_differenceElectronicOffset;
        }

        /// <summary>
        /// Calculates the noise level.
        /// </summary>
        /// <param name="noiseAveragingWindowSize">Size of the noise averaging window.</param>
        private void CalculateNoiseLevel(int noiseAveragingWindowSize)
        {
            // Number of sliding windows, e.g. 100 samples and a window of 10 give 91 windows; the
            // window must not exceed the sample count.
            int n = m_packets.Length - noiseAveragingWindowSize + 1;

            // Calibrate the roll
            double[] calibratedRoll = m_rollCalibrator.CalculateCalibratedRoll(m_packets, m_differenceElectronicOffset);

            // Calculate average
            double average = 0;
            // Mean of the first window, which is moving average number 1.
            for (int j = 0; j < noiseAveragingWindowSize; j++)
            {
                average += calibratedRoll[j];
            }
            average /= noiseAveragingWindowSize;

            double q = average;
            double variance = 0;

            // Calculate noise level
            for (int k = 2; k <= n; k++)
            {
                double prevQ = q;
                // Slides the window by one sample: drops the oldest value and adds the next, in a
                // single O(1) update.
                average += (-calibratedRoll[k - 2] + calibratedRoll[k - 2 + noiseAveragingWindowSize])/noiseAveragingWindowSize;
                // Welford's running mean and variance over the moving averages, so the noise is
                // the spread of windowed roll rather than of raw samples.
                q = q + (average - q)/k;
                variance = variance + (average - prevQ) * (average - q);
            }

            // Sample variance with n - 1; one window (n = 1) divides zero by zero and gives NaN.
            variance = variance/(n - 1);
            m_rollStandardDeviation = Math.Sqrt(variance);
        }

        /// <summary>
        /// Traces the I1 and I2 values from the array.
        /// </summary>
        /// <param name="packets">The packets.</param>
        [SuppressMessage("Microsoft.Performance", "CA1811:AvoidUncalledPrivateCode")]
        static void TracePackets(RollSample[] packets)
        {
            foreach (RollSample rollSample in packets)
            {
                Trace.WriteLine("I1 = " + rollSample.I1 + "   I2 = " + rollSample.I2 + "  Diff = " + rollSample.RollDifference);
            }
        }
    }
}
