/*
 * Pairs a compensated wavelength value with the environmental record it was computed from, and
 * keeps both through cloning.
 */
using System;
using Meltazo.Calibration.Sensors;

namespace Meltazo.Calibration.XLLaserSystem.Laser
{
    /// <summary>
    /// A compensated laser wavelength, with the environmental record it was calculated from.
    /// </summary>
    [Serializable]
    public class LambdaReading : Reading
    {
        private readonly EnvironmentalRecord m_environment;

        public LambdaReading(double value, EnvironmentalRecord environment, bool valid)
            : base(value, valid)
        {
            m_environment = environment;
        }

        public EnvironmentalRecord EnvironmentalRecord
        {
            get { return m_environment; }
        }

        /// <summary>
        /// The clone passes the same environmental record and copies the value and validity of this
        /// reading.
        /// </summary>
        public override IReading Clone()
        {
            return new LambdaReading(ValueOf, m_environment, Valid);
        }
    }
}
