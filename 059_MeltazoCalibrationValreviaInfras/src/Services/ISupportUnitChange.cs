using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.Valrevia.Infrastructure.Services
{
    /// <summary>
    /// Defines the functions of classes capable of changing their DataUnitInformation.
    /// </summary>
    public interface ISupportUnitChange
    {
        /// <summary>
        /// Moves the values of the named dimension to newUnit.
        /// </summary>
        void ChangeUnit(string dimension, IUnit newUnit);
    }
}
