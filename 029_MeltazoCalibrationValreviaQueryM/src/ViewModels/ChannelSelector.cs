namespace Meltazo.Calibration.Valrevia.QueryModule.ViewModels
{
    using System.ComponentModel;

    /// <summary>
    /// Represents a selectable named item.
    /// </summary>
    public class ChannelSelector : INotifyPropertyChanged
    {
        /// <summary>
        /// Holds the selection state; the public property raises PropertyChanged so bound check
        /// boxes stay in step.
        /// </summary>
        private bool m_isSelected;

        /// <summary>
        /// An empty default handler means the event can be raised without a null check, even when
        /// nobody is subscribed.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged = (c, e) => { };

        /// <summary>
        /// Gets or sets name of the thing being selected.
        /// </summary>
        /// <value>
        /// The display name.
        /// </value>
        public string DisplayName { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether [selected].
        /// </summary>
        /// <value>
        /// <c>true</c> if [selected]; otherwise, <c>false</c>.
        /// </value>
        public bool IsSelected
        {
            get
            {
                return m_isSelected;
            }

            set
            {
                m_isSelected = value;
                // The notification is raised on every set, including when the value does not
                // change.
                PropertyChanged(this, new PropertyChangedEventArgs("IsSelected"));
            }
        }

        /// <summary>
        /// Gets or sets the name of the property.
        /// </summary>
        /// <value>
        /// The name.
        /// </value>
        public string Name { get; set; }
    }
}
