using System.Collections.ObjectModel;
using Meltazo.IO.ChannelDecorators;
using Meltazo.IO.ChannelFilters;

namespace Meltazo.Calibration.XLLaserSystem.DX10Sdk
{
    /// <summary>
    /// Passes each value through the inner chain, then through the one filter of a choice that
    /// <see cref="SelectedIndex"/> names; -1 selects none.
    /// </summary>
    internal class PostChoiceDecorator : ChannelDecorator
    {
        private readonly Collection<ChannelFilter> m_choices;
        private volatile int m_selectedIndex = -1;

        public PostChoiceDecorator(Collection<ChannelFilter> choices, ChannelFilter filter)
            : base(filter)
        {
            m_choices = choices;
        }

        /// <summary>
        /// The chosen filter starts afresh when it is selected.
        /// </summary>
        public int SelectedIndex
        {
            get { return m_selectedIndex; }
            set
            {
                if (value != -1)
                {
                    m_choices[value].ResetFilter();
                }
                m_selectedIndex = value;
            }
        }

        public override double Process(double value)
        {
            value = base.Process(value);
            int index = m_selectedIndex;
            return index == -1 ? value : m_choices[index].Process(value);
        }
    }
}
