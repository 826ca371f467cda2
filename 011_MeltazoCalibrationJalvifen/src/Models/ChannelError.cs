/*
 * Holds one channel's measurement error from a test, with its target index, status and whether the
 * point was missed. Only Value notifies listeners when it changes.
 */
using Meltazo.Calibration.UnitService.Interface;
using System;
using System.ComponentModel;
using System.ComponentModel.DataAnnotations;
using System.ComponentModel.DataAnnotations.Schema;


namespace Meltazo.Calibration.Jalvifen.Models
{
    /// <summary>
    /// Holds the information about a measurement error which was
    /// created during a test.
    /// </summary>
    public class ChannelError : INotifyPropertyChanged
    {
        private Measurement m_value;

        public ChannelError()
        {
        }

        public string ChannelName { get; set; }

        public int TargetIndex { get; set; }

        public Measurement Value
        {
            get
            {
                return m_value;
            }
            set
            {
                m_value = value;
                // No name is passed, so the event carries an empty property name, which
                // INotifyPropertyChanged listeners treat as every property having changed.
                NotifyPropertyChanged();
            }
        }

        public string Status { get; set; }

        public bool IsMissed { get; set; }

        #region INotifyPropertyChanged Members

        /// <summary>
        /// Starting with an empty handler means raising the event needs no null check.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged = ( a,
            b ) => { };

        private void NotifyPropertyChanged( String propertyName = "" )
        {
            PropertyChanged( this, new PropertyChangedEventArgs( propertyName ) );
        }

        #endregion
    }
}
