/*
 * Computes the ratio of average I2 to average I1 over 30 samples read after the stream restarts.
 * Fewer than 30 samples raise a RollTuningException. The averages are kept in fields until the
 * next call overwrites them.
 */
using System.Diagnostics.CodeAnalysis;
using System.Threading;
using System.Threading.Tasks;


namespace Meltazo.Calibration.Devices.XM.RollTuning
{
    public class SumGradientOffsetProcedure
    {
        private IXM60RollProxy m_xm60;

        private double m_i1Average;

        private double m_i2Average;

        public SumGradientOffsetProcedure(IXM60RollProxy proxy)
        {
            Guard.ArgumentNotNull(proxy, nameof(proxy));

            m_xm60 = proxy;
        }

        /// <summary>
        /// Example: an I1 average of 200 and an I2 average of 250 give 1.25.
        /// </summary>
        public async Task<double> CalculateSumGradient(CancellationToken token)
        {
            await CalculateAveragedIntensities(token).ConfigureAwaitWithDefault();
            return m_i2Average / m_i1Average;
        }

        private async Task CalculateAveragedIntensities(CancellationToken token)
        {
            // Restarting first means the averages come from fresh samples rather than earlier
            // buffered ones.
            await m_xm60.RestartStream(token).ConfigureAwaitWithDefault();

            short AveragingSize = 30;

            RollSample[] rollSamples = await m_xm60.ReadReceiverStreamAsync(AveragingSize, token).ConfigureAwaitWithDefault();
            // Too few samples would bias averages that divide by the full 30.
            if (rollSamples.Length < AveragingSize)
            {
                throw new RollTuningException("Unable to read required number of packets from stream");
            }

            m_i1Average = 0.0;
            m_i2Average = 0.0;

            foreach (RollSample package in rollSamples)
            {
                m_i1Average += package.I1;
                m_i2Average += package.I2;
            }

            m_i1Average = m_i1Average / AveragingSize;
            m_i2Average = m_i2Average / AveragingSize;
        }
    }
}
