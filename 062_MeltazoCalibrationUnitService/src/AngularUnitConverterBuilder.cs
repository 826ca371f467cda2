/*
 * Checks that the catalog supplies exactly two parameters, factor then angle, and builds one
 * AngularUnitConverter from their values at construction.
 */
using System;
using Meltazo.Calibration.UnitService.Interface;
using Meltazo.Calibration.UnitService.Properties;

namespace Meltazo.Calibration.UnitService
{
    internal sealed class AngularUnitConverterBuilder : IUnitConverterBuilder
    {
        private IUnitConverter m_converter;

        public AngularUnitConverterBuilder(UnitConverterTypeParam[] parameters)
        {
            Guard.ArgumentNotNull(parameters, "parameters");

            if (parameters.Length != 2)
            {
                throw new ArgumentException(Resources.Arg_IncorrectNumberParameters, "parameters");
            }

            if (parameters[0].Name != "factor" || parameters[1].Name != "angle")
            {
                throw new ArgumentException(Resources.Arg_InvalidParameter, "parameters");
            }

            // That converter maps q to q * factor * π / angle; with factor 1 and angle 180, the
            // value 90 becomes π/2, so degrees turn into radians.
            m_converter = new AngularUnitConverter((double)parameters[0].Value.Value, (double)parameters[1].Value.Value);
        }

        public IUnitConverter UnitConverter
        {
            get
            {
                return m_converter;
            }
        }
    }
}
