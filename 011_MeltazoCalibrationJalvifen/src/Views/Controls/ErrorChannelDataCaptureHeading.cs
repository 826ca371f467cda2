/*
 * Describes an error-channel heading for data capture: a header type plus the channel's name,
 * index and unit symbol. Each setter stores its value and raises PropertyChanged with its own
 * property name. There is no equality check, so assigning an unchanged value still notifies
 * bindings. ChannelIndex is a plain int with no range check.
 */
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;

namespace Meltazo.Calibration.Jalvifen.Views.Controls
{
    public class ErrorChannelDataCaptureHeading : IDataCaptureHeading, INotifyPropertyChanged
    {
        private Behaviours.DataCaptureHeaderType m_headerType;
        public Behaviours.DataCaptureHeaderType HeaderType
        {
            get
            {
                return m_headerType;
            }

            set
            {
                m_headerType = value;
                RaisePropertyChanged();
            }
        }

        private string m_channelName;
        public string ChannelName
        {
            get
            {
                return m_channelName;
            }

            set
            {
                m_channelName = value;
                RaisePropertyChanged();
            }
        }

        private int m_channelIndex;
        public int ChannelIndex
        {
            get
            {
                return m_channelIndex;
            }

            set
            {
                m_channelIndex = value;
                RaisePropertyChanged();
            }
        }

        private string m_unitSymbol;
        public string UnitSymbol
        {
            get
            {
                return m_unitSymbol;
            }

            set
            {
                m_unitSymbol = value;
                RaisePropertyChanged();
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;

        /// <summary>
        /// The property name comes from CallerMemberName; when no handler is subscribed the call
        /// does nothing.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate")]
        [SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")]
        protected void RaisePropertyChanged([CallerMemberName] string method = "")
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(method));
            }
        }
    }
}
