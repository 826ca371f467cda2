/*
 * A formattable unit of a dimension and scale, with names, symbol, adjustable default precision
 * and a converter.
 */
using System;

namespace Meltazo.Calibration.Valrevia.LorveVik.Interface
{
    public interface IUnit : IFormattable
    {
        IDimension ParentDimension { get; }

        IScale ParentScale { get; }

        string Name { get; }

        string ShortName { get; }

        string Symbol { get; }

        int DefaultPrecision { get; set; }

        IUnitConverter Converter  { get; }
    }
}
