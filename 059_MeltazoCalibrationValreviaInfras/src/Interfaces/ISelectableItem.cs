namespace Meltazo.Calibration.Valrevia.Infrastructure.Interfaces
{
    using System.ComponentModel;

    /// <summary>
    /// A view model that exposes the ability to identify and inform consumers of the
    /// changed selection state of itself.
    /// </summary>
    public interface ISelectableItem : INotifyPropertyChanged
    {
        /// <summary>
        /// Gets or sets a value indicating the key-name under which this item is stored
        /// in a dictionary.
        /// </summary>
        string DataKey { get; set; }

        /// <summary>
        /// Setting this should raise PropertyChanged, so that listeners learn of the selection
        /// change.
        /// </summary>
        bool IsSelected { get; set; }
    }
}
