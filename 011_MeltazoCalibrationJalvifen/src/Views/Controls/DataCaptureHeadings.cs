/*
 * Holds a data-capture heading as a header type and its text, raising PropertyChanged on every set
 * so bindings refresh; setters store the value without comparing it, so assigning the same value
 * still notifies.
 */
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Runtime.CompilerServices;

namespace Meltazo.Calibration.Jalvifen.Views.Controls
{
    public class DataCaptureHeadings : IDataCaptureHeading, INotifyPropertyChanged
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

        private string m_headerText;
        public string HeaderText
        {
            get
            {
                return m_headerText;
            }

            set
            {
                m_headerText = value;
                RaisePropertyChanged();
            }
        }

        public event PropertyChangedEventHandler PropertyChanged;
        /// <summary>
        /// CallerMemberName fills in the name of the property whose setter called, and nothing is
        /// raised when no handler is attached.
        /// </summary>
        [SuppressMessage("Microsoft.Design", "CA1026:DefaultParametersShouldNotBeUsed")]
        [SuppressMessage("Microsoft.Design", "CA1030:UseEventsWhereAppropriate")]
        protected void RaisePropertyChanged([CallerMemberName] string method = "")
        {
            if (PropertyChanged != null)
            {
                PropertyChanged(this, new PropertyChangedEventArgs(method));
            }
        }
    }
}
