/*
 * Checks two catalog parameters, gradient then intercept, and creates one LinearUnitConverter from
 * them at construction, which UnitConverter then returns.
 */
using System;
using Meltazo.Calibration.UnitService.Interface;
using Meltazo.Calibration.UnitService.Properties;

namespace Meltazo.Calibration.UnitService
{
    internal sealed class LinearUnitConverterBuilder : IUnitConverterBuilder
    {
        private IUnitConverter m_converter;

        public LinearUnitConverterBuilder(UnitConverterTypeParam[] parameters)
        {
            Guard.ArgumentNotNull(parameters, "parameters");

            if (parameters.Length != 2)
            {
                throw new ArgumentException(Resources.Arg_IncorrectNumberParameters, "parameters");
            }

            if (parameters[0].Name != "gradient" || parameters[1].Name != "intercept")
            {
                throw new ArgumentException(Resources.Arg_InvalidParameter, "parameters");
            }

            // The converter computes gradient * q + intercept toward primary units and inverts it
            // on the way back; with gradient 2 and intercept 1, the value 3 becomes 7 and 7
            // returns to 3.
            m_converter = new LinearUnitConverter((double)parameters[0].Value.Value, (double)parameters[1].Value.Value);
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
