using Meltazo.Calibration.UnitService.Interface;

namespace Meltazo.Calibration.UnitService
{
    /// <summary>
    /// Describes methods for retrieving a UnitConverter.
    /// </summary>
    interface IUnitConverterBuilder
    {
        /// <summary>
        /// Gets the unit converter specified in this builder.
        /// </summary>
        /// <value>
        /// The unit converter.
        /// </value>
        IUnitConverter UnitConverter
        { get; }
    }
}
