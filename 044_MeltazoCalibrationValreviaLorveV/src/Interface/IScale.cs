/*
 * A named scale of a dimension, with units by key and a settable locale unit.
 */
using System.Collections.Generic;

namespace Meltazo.Calibration.Valrevia.LorveVik.Interface
{
    public interface IScale
    {
        string Name { get; }

        IDimension ScaleDimension { get; }

        IDictionary<string, IUnit> Units { get; }

        IUnit LocaleUnit { get; set; }
    }
}
