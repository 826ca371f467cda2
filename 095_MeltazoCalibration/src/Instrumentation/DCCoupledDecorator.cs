/*
 * Builds a fixed chain of decorators in front of a supplied filter: preset and sense, then a
 * moving average, then datum, then that filter. Process and ResetFilter enter the chain at its
 * outer end. The other members forward to the matching stage, so callers can datum, change the
 * response time, flip the direction or set a preset on one object.
 */
using Meltazo.IO.ChannelDecorators;
using Meltazo.IO.ChannelFilters;

namespace Meltazo.Calibration.Instrumentation
{
    public class DCCoupledDecorator : ChannelDecorator
    {
        public DCCoupledDecorator(Instrument instrument, double responseTime, double inputFrequency, ChannelFilter filter)
            : base((ChannelFilter)null)
        {
            // Each stage wraps the one built before it, so construction runs innermost first.
            m_datum = new DatumDecorator(instrument, filter);
            m_ewma = new EwmaDecorator(responseTime, inputFrequency, m_datum);
            m_preset = new PresetDecorator(m_ewma);
            // The chain's outer end. This object's own base gets no filter, and all processing
            // goes through this reference.
            m_firstFilter = m_preset;
        }

        public void Datum()
        {
            m_datum.Datum();
        }

        public void ToggleDirectionSense()
        {
            m_preset.ToggleDirectionSense();
        }

        public override void ResetFilter()
        {
            m_firstFilter.ResetFilter();
        }

        public override double Process(double value)
        {
            return m_firstFilter.Process(value);
        }

        public double ResponseTime
        {
            get
            {
                return m_ewma.ResponseTime;
            }
            set
            {
                m_ewma.ResponseTime = value;
            }
        }

        public bool IsDatumComplete
        {
            get
            {
                return m_datum.IsDatumComplete;
            }
        }

        public double DatumFringeCount
        {
            get
            {
                return m_datum.Value;
            }
        }

        public DirectionSense DirectionSense
        {
            get
            {
                return m_preset.DirectionSense;
            }
            set
            {
                m_preset.DirectionSense = value;
            }
        }

        public double Preset
        {
            get
            {
                return m_preset.ValueOf;
            }
            // Goes through ValueOf, which negates in Reverse sense. Changing the direction
            // afterwards therefore changes what this getter returns.
            set
            {
                m_preset.ValueOf = value;
            }
        }

        EwmaDecorator m_ewma;

        DatumDecorator m_datum;

        PresetDecorator m_preset;

        ChannelFilter m_firstFilter;
    }
}
