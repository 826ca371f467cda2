using System;
using Meltazo.IO.ChannelFilters;
using Meltazo.IO.ChannelDecorators;
using Meltazo.Calibration.XLLaserSystem.Laser;

namespace Meltazo.Calibration.XLLaserSystem.DX10Sdk
{
    /// <summary>
    /// The SpecialisedDroDecorator class strips off one <see cref="IDecorator">decorator</see> acting the 
    /// updates the <see cref="DroCallback">callback</see>.  It is upto the decorator to ensure that the callback
    /// is calls in a timely manner.
    /// </summary>
    [global::System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1812:AvoidUninstantiatedInternalClasses", Justification = "It is deserialised through interprocess marshalling.")]
    internal class SpecialisedDroDecorator : ChannelDecorator
    {
        /// <summary>A delegate which determines which of the two lateral measurements are updated.</summary>
        private delegate Double Differentiator();

        private double m_pt0;
        private double m_pt1;
        /// <summary>
        /// Set on the first output tick, when m_params still differs from the channel's parameters,
        /// and swapped each time the parameters change.
        /// </summary>
        private Differentiator OutputFilter;

        private int    m_count;
        private int    m_sampleCount;
        private double m_sampleRate;
        private double m_tickRate;

        private DroCallback m_callback;

        private XLChannel   m_channel;
        
        private Object      m_params;

        /// <summary>
        /// Initialises a new instance of the <see cref="SpecialisedDroDecorator"/> class with a ChannelFilter.
        /// </summary>
        /// <param name="channel">The <see cref="XLChannel"/> that underpins this decorator.</param>
        /// <param name="sampleRate">The output rate at which the decorator should run.</param>
        /// <param name="callback">The method to call once the decorator has been updated.</param>
        /// <param name="filter">The filter to apply.</param>
        /// <exception cref="ArgumentNullException"><paramref name="callback"/> is null.</exception>
        public SpecialisedDroDecorator(XLChannel channel, double sampleRate, double inputFrequency, DroCallback callback, ChannelFilter filter)
            : base(filter)
        {
            if (channel == null)
            {
                throw new ArgumentNullException("channel");
            }

            if (callback == null)
            {
                throw new ArgumentNullException("callback");
            }

            if (sampleRate <= 0)
            {
                throw new ArgumentException("sampleRate");
            }

            m_channel = channel;
            m_callback = callback;

            m_sampleRate = sampleRate;
            // This is the number of input samples per output tick, truncated. For example, an
            // input of 1000 Hz and an output of 30 Hz gives 33. A value below 1 makes every input
            // sample a tick.
            m_sampleCount = (int) (inputFrequency / sampleRate);
            m_tickRate = inputFrequency / Math.Max(m_sampleCount, 1);

            m_count = m_sampleCount;
            m_pt0 = Double.NaN;
            m_pt1 = Double.NaN;
        }

        /// <summary>
        /// Each output tick shifts the last filtered value into m_pt0 and stores the new one in
        /// m_pt1, then calls back with either displacement or velocity.
        /// </summary>
        public override double Process(double value)
        {
            // On a channel reset the next tick comes one sample later, and m_pt0 is cleared so
            // that no velocity is worked out across the reset.
            if (m_channel.IsReset)
            {
                m_pt0 = Double.NaN;
                m_pt1 = value;
                m_count = m_sampleCount + 1;
            }

            value  = base.Process(value);
            
            // m_count counts down once per input sample and is reloaded after each tick.
            if(--m_count <= 0)
            {
                m_pt0 = m_pt1;
                m_pt1 = value;

                Object newParams = m_channel.XLMeasurementParameters;
                // The parameters are compared by reference, so any new parameters object counts as
                // a change, even with equal contents.
                if(newParams != m_params)
                {
                    // Let the value drain out, if there is one
                    m_pt0 = double.NaN;

                    // The cast throws if the channel's parameters are not
                    // DX10SdkMeasurementParameters.
                    var mp = (DX10SdkMeasurementParameters) newParams;
                    if(mp.MeasurementMode != MeasurementModeKind.VelocityRetro)
                    {
                        OutputFilter = new Differentiator(OutputDisplacement);
                        m_callback(OutputFilter());
                    }
                    else
                    {
                        // In velocity mode the callback is skipped on the change tick, because the
                        // result would be NaN with m_pt0 cleared.
                        OutputFilter = new Differentiator(OutputVelocity);
                    }
                }
                else
                {
                    m_callback(OutputFilter());
                }

                m_params = newParams;
                m_count = m_sampleCount;
            }

            return value;
        }

        private void Clear()
        {
            m_pt0 = Double.NaN;
            m_pt1 = Double.NaN;
        }

        private double OutputDisplacement() 
        {
            return m_pt1; 
        }

        private double OutputVelocity() 
        {
            if (Double.IsNaN(m_pt0) || Double.IsNaN(m_pt1))
            {
                return Double.NaN;
            }

            // The difference between two ticks is multiplied by the actual tick rate to give a rate per
            // second. For example, 0.01 between ticks every 33 samples at 1000 Hz gives about 0.303.
            double value = m_tickRate * (m_pt1 - m_pt0);
            
            return value;
        }

        public double SampleRate
        {
            get { return m_sampleRate; }
        }
    }
}
