namespace Meltazo.Calibration.CombinedReport.ViewModel
{
    using System;
    using Microsoft.Practices.Prism.Mvvm;
    using System.Xml.Serialization;

    /// <summary>
    /// View Modle to store Children data
    /// </summary>
    [Serializable]
    public class ChildrenData : BindableBase
    {
        /// <summary>
        /// Local storage of already chosen value
        /// </summary>
        private bool m_isSelected;

        /// <summary>
        /// Local storage of postion
        /// </summary>
        private int m_postionRank;

        /// <summary>
        /// Gets or sets a value indicating whether module is applicable for selection
        /// </summary>
        public bool IsApplicable { get; set; }

        /// <summary>
        /// Gets or sets a value indicating whether the component is selected
        /// </summary>
        public bool IsSelected
        {
            get
            {
                return this.m_isSelected;
            }

            set
            {
                // Notification is raised only on a real change, so rebinding the same value does
                // not trigger the view.
                if (this.m_isSelected != value)
                {
                    this.m_isSelected = value;
                    this.OnPropertyChanged(() => this.IsSelected);
                }
            }
        }

        /// <summary>
        /// Gets or sets name of the sub analysis
        /// </summary>
        public string Name { get; set; }

        /// <summary>
        /// Gets or sets postion of stored sub analysis
        /// </summary>
        [XmlElement]
        public int PostionRank
        {
            get
            {
                return this.m_postionRank;
            }

            set
            {
                // An unchanged rank raises no property change, which avoids redundant updates
                // while items are reordered.
                if (this.m_postionRank != value)
                {
                    this.m_postionRank = value;
                    this.OnPropertyChanged(() => this.PostionRank);
                }
            }
        }
    }
}
