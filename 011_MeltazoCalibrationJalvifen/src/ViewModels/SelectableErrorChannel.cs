/*
 * Represents one error channel a user can select; selecting it publishes its name and unit through
 * the event aggregator as a ChannelChangedEvent.
 */
using System.Diagnostics;
using Microsoft.Practices.Prism.PubSubEvents;
using Meltazo.Calibration.Jalvifen.Infrastructure;
using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Jalvifen.ViewModels
{
    [DebuggerDisplay("SelectableErrorChannel => {ChannelName}")]
    public class SelectableErrorChannel : ViewModelBase
    {
        public SelectableErrorChannel(IEventAggregator eventAggregator)
        {
            Guard.ArgumentNotNull(eventAggregator);
            m_eventAggregator = eventAggregator;
        }

        private IEventAggregator m_eventAggregator; 

        public string ChannelName { get; set; }
        public bool IsSelected {
            get { return m_selected;}
            set
            {
                m_selected = value;
                RaisePropertyChanged("IsSelected");

                // Only selecting publishes; deselecting raises PropertyChanged alone. ChannelName
                // and Unit must be set before selecting, because their values at that moment are
                // what is sent.
                if (value)
                {
                    m_eventAggregator.GetEvent<ChannelChangedEvent>().Publish(new ChannelChangedEventArgs(ChannelName, Unit));
                }
            }
        }

        private bool m_selected;

        public IUnit Unit { get; set; }
    }
}
