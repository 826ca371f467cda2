namespace Meltazo.Calibration.Jalvifen.ViewModels
{
    using Meltazo.Calibration.Jalvifen.Infrastructure;

    /// <summary>
    /// VM for a target displayed in the Errors view.
    /// </summary>
    public class DisplayableTarget : ViewModelBase
    {
        private DisplayableMeasurement m_target;
        private int m_indexValue;

        /// <summary>
        /// Initializes a new instance of the <see cref="DisplayableTarget"/> class.
        /// </summary>
        /// <param name="displayMeasurement">The display measurement.</param>
        /// <param name="index">The index.</param>
        public DisplayableTarget(DisplayableMeasurement displayMeasurement, int index)
        {
            Target = displayMeasurement;
            IndexValue = index;
        }

        /// <summary>
        /// Gets the target.
        /// </summary>
        /// <value>
        /// The target.
        /// </value>
        public DisplayableMeasurement Target
        {
            get
            {
                return m_target;
            }

            private set
            {
                m_target = value;
                this.RaisePropertyChanged("Target");
            }
        }

        /// <summary>
        /// Gets the index value.
        /// </summary>
        public int IndexValue
        {
            get
            {
                return m_indexValue;
            }

            private set
            {
                m_indexValue = value;
                this.RaisePropertyChanged("IndexValue");
            }
        }
    }
}
