namespace Meltazo.Calibration.UnitService.Interface
{
    using System.Collections.Generic;

    /// <summary>
    /// Defines properties for retrieving information about a scale in the *[FBD[GUID $d028b4df-5889-435a-97c5-e7244398a09c$]]*
    /// [..\..\Assemblies\meltazo.calibration.nistunits.dll|MeasUnitsDll.chm::/Meltazo.Calibration.NistUnits.Scales.htm] interface.
    /// </summary>
    public interface IScale
    {
        /// <summary>
        /// Gets or sets the Locale unit.
        /// </summary>
        IUnit LocaleUnit { get; set; }

        /// <summary>
        /// Gets the name of the <see cref="IScale"/> instance.
        /// </summary>
        string Name { get; }

        /// <summary>
        /// Gets the <see cref="IDimension"/> that this <see cref="IScale"/> belongs to.
        /// </summary>
        IDimension ScaleDimension { get; }

        /// <summary>
        /// Gets a collection of units of measurement attached for this scale directly.
        /// </summary>
        IDictionary<string, IUnit> Units { get; }
    }
}
