namespace Meltazo.Calibration.Valrevia.Infrastructure.Services
{
    using Meltazo.Calibration.UnitService.Interface;
    using System.ComponentModel;
    using System.Windows.Input;

    /// <summary>
    /// Provides a full API to a service that supports collecting a set of unit changes to a vocabulary
    /// of measurement characteristics that are dependent on each other.
    /// </summary>
    public interface IUnitChangeService : INotifyPropertyChanged
    {
        /// <summary>
        /// Gets the running service's display unit for linear measurements
        /// </summary>
        string PrimaryUnitOfMeasurement { get; }

        /// <summary>
        /// Return an ICommand that is bound to the intent
        /// to change the units in use.
        /// </summary>
        ICommand ChangeUnits { get; }

        /// <summary>
        /// Displays the XAML view that allows the user to change values/units for the subclasses of the vocabulary.
        /// </summary>
        void ShowUnitChangeInterface();

        /// <summary>
        /// Registers a unique instance of a character to the service's unit book.
        /// </summary>
        /// <param name="name">Characteristic name</param>
        /// <param name="dim">Dimensionality of the characteristic</param>
        /// <param name="currentUnit">Unit of the characteristic</param>
        void RegisterDimension(string name, IDimension dim, IUnit currentUnit);

        /// <summary>
        /// Clears the registered dimensions and unit changes.
        /// </summary>
        void Reset();
    }
}
