namespace Meltazo.Calibration.UnitService.Interface
{
    using System.Collections.Generic;

    /// <summary>
    /// Defines properties for retrieving information about a dimension in the
    /// [..\..\Assemblies\meltazo.calibration.nistunits.dll|MeasUnitsDll.chm::/Meltazo.Calibration.NistUnits.Dimensions.htm]
    /// interface.
    /// </summary>
    public interface IDimension
    {
        /// <summary>
        /// Gets the dimension that this <see cref="IDimension"/> instance is derived from.
        /// </summary>
        IDimension Derivative { get; }

        /// <summary>
        /// Gets or sets the locale unit.
        /// </summary>
        IUnit LocaleUnit { get; set; }

        /// <summary>
        /// Gets the name of the <see cref="IDimension"/> instance.
        /// </summary>
        string Name { get; }

        /// <summary>
        /// Gets a collection all the scales attached to <see cref="IDimension"/>.
        /// </summary>
        IDictionary<string, IScale> Scales { get; }

        /// <summary>
        /// Gets a collection of units of measurement attached for this dimension directly and
        /// the inherited from the <see cref="Derivative"/>.
        /// </summary>
        /// <remarks>
        /// <para>
        ///   This dictionary will include units attached to this dimension directly and all the
        ///   derivatives (<see cref="Derivative"/>), this will automatically generate derived units
        ///   that are attached to this dimension.
        /// </para>
        /// </remarks>
        IDictionary<string, IUnit> Units { get; }
    }
}
