namespace Meltazo.Calibration.UnitService.Interface
{
    using System;

    /// <summary>
    /// Defines properties for retrieving information about a unit of measurement, this defines
    /// how the measurement should be displayed.
    /// </summary>
    /// <remarks>
    /// <para>
    ///   An <see cref="IUnit"/> uses <see cref="IUnit.DefaultPrecision"/> to state how many decimal
    ///   places measurements of the unit are formatted with.
    /// </para>
    /// <para>
    ///   To convert values from a unit of measurement it uses an <see cref="IUnitConverter"/>, which
    ///   converts quantities to and from the unit of measurement underlying the dimension.
    /// </para>
    /// </remarks>
    public interface IUnit : IFormattable
    {
        /// <summary>
        /// Gets the unit conversion algorithm.
        /// </summary>
        /// <value>The conversion algorithm.</value>
        IUnitConverter Converter { get; }

        /// <summary>
        /// Gets or sets the decimal places used when formatting a measurement of this unit.
        /// </summary>
        int DefaultPrecision { get; set; }

        /// <summary>
        /// Gets the name of the unit.
        /// </summary>
        string Name { get; }

        /// <summary>
        /// Gets the Dimension the unit belongs to.
        /// </summary>
        IDimension ParentDimension { get; }

        /// <summary>
        /// Gets the scale of measurement the unit belongs to.
        /// </summary>
        IScale ParentScale { get; }

        /// <summary>
        /// Gets a short unit name used for measurement of the dimension
        /// </summary>
        string ShortName { get; }

        /// <summary>
        /// Gets the symbol used when formatting and parsing a measurement of this unit.
        /// </summary>
        /// <value>The symbol used where the unit is appended to a quantity.</value>
        string Symbol { get; }
    }
}
