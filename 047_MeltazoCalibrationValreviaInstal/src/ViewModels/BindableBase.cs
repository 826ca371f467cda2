/*
 * Lets view-model property setters notify bound views of changes through OnPropertyChanged.
 */
using System.ComponentModel;

namespace Meltazo.Calibration.Valrevia.Installer.Bootstrapper.ViewModels
{
    /// <summary>
    /// A bindable base class
    /// </summary>
    class BindableBase : INotifyPropertyChanged 
    {
        public void OnPropertyChanged(string propertyName)
        {
            this.PropertyChanged(this, new PropertyChangedEventArgs(propertyName));
        }

        /// <summary>
        /// The empty initial handler keeps the event non-null, so OnPropertyChanged can invoke it
        /// without a check.
        /// </summary>
        public event PropertyChangedEventHandler PropertyChanged = (d, e) => { };
    }
}
