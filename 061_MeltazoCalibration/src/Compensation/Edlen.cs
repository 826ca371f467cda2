using System;

namespace Meltazo.Calibration.Compensation
{
    /// <summary>
    /// Edlen calculation 
    /// </summary>
    public class Edlen
	{
		/// <summary>
		/// Standard air pressure value pascals
		/// </summary>
		public const double StandardAirPressure = 101325;

		/// <summary>
		/// Standard air humidity as %
		/// </summary>
		public const double StandardAirHumidity = 50;

		/// <summary>
		/// Standard temperature degrees centigrade
		/// </summary>
		public const double StandardAirTemperature = 20;

		/// <summary>
		/// Holds the vacuum wavelength in micrometres exactly as passed in; every calculated
		/// wavelength is this divided by the refractive index factor.
		/// </summary>
		private readonly double m_kdFundamLambda;
		private readonly double m_kdSqSigma;
		private readonly double m_kdNS;

		/// <summary>
		/// Initializes a new instance of the <see cref="Edlen"/> class.
		/// </summary>
		/// <param name="vacuumWavelengthInUm">The vacuum wavelength in um.</param>
		public Edlen(double vacuumWavelengthInUm)
		{
			m_kdFundamLambda = vacuumWavelengthInUm;

			// Wavenumber squared in inverse square micrometres, so the wavelength must be given in
			// micrometres; zero gives infinity.
			m_kdSqSigma = 1.0 / (vacuumWavelengthInUm * vacuumWavelengthInUm);
			// Dispersion term evaluated once per wavelength; it depends only on the wavelength, so
			// CalculateFromPartialPressure reuses it for every air condition.
			m_kdNS = 8342.54 + 2406147.0 / (130.0 - m_kdSqSigma) + 15998.0 / (38.9 - m_kdSqSigma);
			// Scaled by 1e-8 so it becomes the refractivity (n - 1) of standard dry air.
			m_kdNS = m_kdNS / 100000000.0;
		}

		/// <summary>
		/// Gets the vacuum wavelength.
		/// </summary>
		/// <value>The vacuum wavelength.</value>
		public double VacuumWavelength
		{
			get
			{
				return m_kdFundamLambda;
			}
		}

		/// <summary>
		/// Gets the saturated water vapor pressure.
		/// </summary>
		/// <param name="temperature">The temperature in degrees centigrade.</param>
		public static double GetSaturatedWaterVaporPressure(double temperature)
		{
			// The fit below works on absolute temperature relative to the critical temperature
			// 647.096 K.
			double dKelvin = temperature + 273.15;
			double dTheta = 1.0 - (dKelvin / 647.096);

			double dSqrt = Math.Sqrt(dTheta);
			double dTheta2 = dTheta * dTheta;
			double dTheta4 = dTheta2 * dTheta2;

			// Sum of powers of theta including half powers; theta must stay non-negative, so
			// temperatures above the critical point yield NaN from the square root.
			double dLnOmoo = -7.85951783 * dTheta +
							1.84408259 * (dTheta2 / dSqrt) +
							-11.7866497 * (dTheta * dTheta2) +
							22.6807411 * (dTheta4 / dSqrt) +
							-15.9618719 * dTheta4 +
							1.80122502 * (dTheta4 * dTheta4 / dSqrt);

			// The sum is ln(Ps/Pc) scaled by Tc/T; exponentiating and multiplying by the critical
			// pressure 22.064e6 Pa gives the saturated pressure in pascals.
			double dLnPr = dLnOmoo * 647.096 / dKelvin;
			double dPr = Math.Exp(dLnPr);
			dPr *= 22.064e6;

			return dPr;
		}

		/// <summary>
		/// Gets the partial pressure of water vapor.
		/// </summary>
		/// <param name="humidity">The humidity.</param>
		/// <param name="airTemp">The air temp.</param>
		public static double GetPartialPressureOfWaterVapor(double humidity, double airTemp)
		{
			double dPs = GetSaturatedWaterVaporPressure(airTemp);
			// Humidity is a percentage, so 50 at 20 °C gives half the saturated pressure, roughly
			// 1170 Pa.
			double dP = dPs * (humidity / 100.0);
			return dP;
		}

		/// <summary>
		/// Gets the humidity.
		/// </summary>
		/// <param name="partialPressureWaterVapor">The partial pressure water vapor.</param>
		/// <param name="airTemp">The air temp.</param>
		public static double GetHumidity(double partialPressureWaterVapor, double airTemp)
		{
			double dPs = GetSaturatedWaterVaporPressure(airTemp);
			// Inverse of GetPartialPressureOfWaterVapor for the same temperature, returned as a
			// percentage.
			double dHumidity = (partialPressureWaterVapor / dPs) * 100.0;

			return dHumidity;
		}

		/// <summary>
		/// Calculates the wavelength for the given air conditions.
		/// </summary>
		/// <param name="airTemp">Air temperature in centigrade.</param>
		/// <param name="pressure">Atmospheric pressure in Pascals.</param>
		/// <param name="humidity">The relative humidity as a percentage</param>
		/// <returns>The calculated wavelength</returns>
		public double Calculate(double airTemp, double pressure, double humidity)
		{
			double dPpwv = GetPartialPressureOfWaterVapor(humidity, airTemp);
			return CalculateFromPartialPressure(airTemp, pressure, dPpwv);
		}

		/// <summary>
		/// Calculates the wavelength for the given air conditions.
		/// </summary>
		/// <param name="airTemp">Air temperature in centigrade.</param>
		/// <param name="pressure">Atmospheric pressure in Pascals.</param>
		/// <param name="partialPressureWaterVapor"> The partial pressure of water vapor in Pascals</param>
		/// <returns>The calculated wavelength</returns>
		public double CalculateFromPartialPressure(double airTemp, double pressure, double partialPressureWaterVapor)
		{

			// Temperature correction of the dry air density term; pressure is in pascals and
			// temperature in °C.
			double dVelocityAir = 96095.43 * (1.0 + 0.003661 * airTemp);
			// Small compressibility correction that grows with pressure and falls with
			// temperature, applied as a relative factor.
			double dPx = pressure * 0.0000000001 * (60.1 - 0.972 * airTemp);
			double dT = pressure * (1.0 + dPx);

			double dCFactor = 1.0 + (m_kdNS * dT / dVelocityAir);
			double dTemp = 292.75 / (airTemp + 273.15);

			// Water vapour lowers the refractive index, so its term is subtracted; the vapour
			// pressure must be in pascals.
			double dFactor = dCFactor - (dTemp * partialPressureWaterVapor * (3.7345 - 0.0401 * m_kdSqSigma) * 0.0000000001);

			// Dividing by the index factor turns the vacuum wavelength into the wavelength in air,
			// in the same units.
			double dWavelength = m_kdFundamLambda / dFactor;
			return dWavelength;
		}

		/// <summary>
		/// Calculates the wavelength for the given air conditions.
		/// </summary>
		/// <returns>The calculated wavelength</returns>
		public double NtpLambda => Calculate(StandardAirTemperature, StandardAirPressure, StandardAirHumidity);
	}
}
