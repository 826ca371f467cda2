using System.Collections.Generic;

namespace Meltazo.Calibration.Valrevia.LorveVik.Interface
{
    public interface IDimension
    {
        string Name { get; }

        IDictionary<string, IUnit> Units { get; }

        IDictionary<string, IScale> Scales { get; }

        IUnit LocaleUnit { get; set; }

        /// <summary>
        /// Gets a value for the dimension equivalent to the time derivative of the current dimension. 
        /// </summary>
        IDimension Derivative { get; }
    }
}
