/*
 * Updates a BaseLaserConfiguration held by reference, so every holder of that configuration sees
 * the new values. The air methods compute Lambda with the Edlen calculator from the vacuum
 * wavelength fixed at construction. The material method recomputes MaterialExpansionFactor from a
 * temperature and an expansion coefficient.
 */
using System;
using Meltazo.Calibration.Compensation;

namespace Meltazo.Calibration.Jalvifen.Models.XL
{
    public class Compensator
    {
        private BaseLaserConfiguration m_config;
        private readonly double VacuumWavelength;

        public Compensator(BaseLaserConfiguration config,double vacuumWavelength)
        {
            m_config = config;
            VacuumWavelength = vacuumWavelength;
        }

        /// <summary>
        /// A NaN result leaves the previous Lambda in place rather than storing it.
        /// </summary>
        public void UpdateAirCompensation(double airTemperature, double airPressure, double partialPressureOfWaterVapor)
        {
            var compensator = new Edlen(VacuumWavelength);
            double lambda = compensator.CalculateFromPartialPressure( airTemperature, airPressure,partialPressureOfWaterVapor);
            if (!double.IsNaN(lambda))
            {
                m_config.Lambda = lambda;
            }
        }

        /// <summary>
        /// Same as UpdateAirCompensation, but passes a fixed 50 as the third argument of Calculate.
        /// </summary>
        public void UpdateAirCompensationLite(double airTemperature, double airPressure)
        {
            var compensator = new Edlen(VacuumWavelength);
            double lambda = compensator.Calculate(airTemperature, airPressure, 50);
            if (!double.IsNaN(lambda))
            {
                m_config.Lambda = lambda;
            }
        }

        /// <summary>
        /// Factor = 1 - coefficient × (temperature - 20.0) × 1e-6, which is exactly 1 at 20.0.
        /// Example: coefficient 11.7 at 25.0 gives 1 - 11.7 × 5 × 1e-6 = 0.9999415. Only the
        /// temperature is checked; a NaN coefficient yields a NaN factor.
        /// </summary>
        public void UpdateMaterialExpansionFactor(double averageTemperature, double coefficientOfThermalExpansion)
        {
            if (double.IsInfinity(averageTemperature) || double.IsNaN(averageTemperature))
            {
                throw new ArgumentException("Average temperature is invalid", "averageTemperature");
            }
            m_config.MaterialExpansionFactor = 1.0 - coefficientOfThermalExpansion * (averageTemperature - 20.0) * 1e-6;
        }
    }
}
