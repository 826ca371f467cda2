using System;
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Devices.XM.RollTuning
{
    /// <summary>
    /// Converts packets into a calibrated roll values.
    /// </summary>
    public class RollCalibrator
    {
        /// <summary>
        /// Gets or sets the difference electronic offset.
        /// </summary>
        public double DifferenceElectronicOffset { get; set; }

        /// <summary>
        /// Gets or sets the roll scale.
        /// </summary>
        public double RollScale { get; set; }

        /// <summary>
        /// Gets or sets the sum gradient.
        /// </summary>
        public double SumGradient { get; set; }

        /// <summary>
        /// Gets or sets the sum offset.
        /// </summary>
        public double SumOffset { get; set; }

        /// <summary>
        /// Initializes a new instance of the <see cref="RollCalibrator"/> class.
        /// </summary>
        public RollCalibrator()
        {               
            DifferenceElectronicOffset = 0;
            // Default scale; the roll is scaled by this value divided by the sum term.
            RollScale = 1400;           
            SumGradient = 1;
            SumOffset = 0;
        }

        /// <summary>
        /// Calculates the calibrated roll.
        /// </summary>
        /// <param name="packet">The packet.</param>
        /// <returns></returns>
        public double CalculateCalibratedRoll(RollSample packet)
        {
            return CalculateCalibratedRoll(packet, DifferenceElectronicOffset);
        }

        /// <summary>
        /// Calculates the calibrated roll for a set of packets.
        /// </summary>
        /// <param name="packets">The packets.</param>
        /// <returns></returns>
        public double[] CalculateCalibratedRoll(RollSample[] packets)
        {
            return CalculateCalibratedRoll(packets, DifferenceElectronicOffset);
        }

        /// <summary>
        /// Calculates the calibrated roll for the packet supplied.
        /// </summary>
        /// <param name="packet">The receiver packet.</param>
        /// <param name="differenceElectronicOffset">The difference electronic offset.</param>
        /// <returns>double Calibrated Roll</returns>
        public double CalculateCalibratedRoll(RollSample packet, double differenceElectronicOffset)
        {
            // Weighted sum of the two signals; at zero the result is infinite or NaN, since
            // floating-point division does not throw.
            var det = packet.I2 + SumGradient * packet.I1 + SumOffset;
            // E.g. I1 = I2 = 700, gradient 1, offset 0, difference 10, offset 4: 1400 * 6 / 1400 =
            // 6.
            var retVal = RollScale * (packet.RollDifference - differenceElectronicOffset) / det;
            return retVal;
        }
        
        /// <summary>
        /// Calculates the calibrated roll for the packets supplied.
        /// </summary>
        /// <param name="packets">The receiver packets.</param>
        /// <param name="differenceElectronicOffset">The difference electronic offset.</param>
        /// <returns>Double array of Calibrated Roll</returns>
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public double[] CalculateCalibratedRoll(RollSample[] packets, double differenceElectronicOffset)
        {
            Guard.ArgumentNotNull(packets, "packets");

            var calibratedRoll = new double[packets.Length];
            for (int i = 0; i < packets.Length; i++)
            {
                calibratedRoll[i] = CalculateCalibratedRoll(packets[i], differenceElectronicOffset);
            }
            return calibratedRoll;
        }

        /// <summary>
        /// Calculates the gain imbalance.
        /// </summary>
        /// <param name="i1">The counter phase signal 1.</param>
        /// <param name="i2">The counter phase signal 2.</param>
        /// <returns></returns>
        public double CalculateGainImbalance(ushort i1, ushort i2)
        {
            // Same denominator as the roll; the result is 0 when I2 equals SumGradient*I1 +
            // SumOffset.
            var det = i2 + SumGradient*i1 + SumOffset;
            // E.g. I1 = 600, I2 = 800 with defaults gives 200 / 1400, about 0.143.
            return (i2 - SumGradient*i1 - SumOffset)/det;
        }
    }
}
