/*
 * Builds a converter from exactly two catalog parameters, named gradient then intercept, by
 * wrapping a LinearUnitConverter in an AdaptableUnitConverter. The constructor does all the work,
 * and the property only hands back the result.
 */
using System;
using Meltazo.Calibration.UnitService.Interface;
using Meltazo.Calibration.UnitService.Properties;

namespace Meltazo.Calibration.UnitService
{
    internal sealed class AdaptableLinearUnitConverterBuilder : IUnitConverterBuilder
    {
        private IUnitConverter m_converter;

        public AdaptableLinearUnitConverterBuilder(UnitConverterTypeParam[] parameters)
        {
            Guard.ArgumentNotNull(parameters, "parameters");

            if (parameters.Length != 2)
            {
                throw new ArgumentException(Resources.Arg_IncorrectNumberParameters, "parameters");
            }

            // Order matters: a list with the same two names swapped is rejected.
            if (parameters[0].Name != "gradient" || parameters[1].Name != "intercept")
            {
                throw new ArgumentException(Resources.Arg_InvalidParameter, "parameters");
            }

            // A parameter with no Value object throws NullReferenceException here.
            var linearConverter = new LinearUnitConverter((double)parameters[0].Value.Value, (double)parameters[1].Value.Value);
            m_converter = new AdaptableUnitConverter(linearConverter);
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
