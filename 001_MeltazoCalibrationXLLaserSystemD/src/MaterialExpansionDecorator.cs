using Meltazo.Calibration.Compensation;
using Meltazo.IO.ChannelDecorators;
using Meltazo.IO.ChannelFilters;

namespace Meltazo.Calibration.XLLaserSystem.DX10Sdk
{
    /// <summary>
    /// Brings each length back to the material at 20 °C: the value is divided by
    /// 1 + coefficient (ppm/°C) x (material temperature - 20).
    /// </summary>
    internal class MaterialExpansionDecorator : ChannelDecorator
    {
        private volatile MaterialExpansion m_expansion = new MaterialExpansion();

        public MaterialExpansionDecorator(ChannelFilter filter)
            : base(filter)
        {
        }

        public double ExpansionCoefficient
        {
            get { return m_expansion.Coefficient; }
            set { m_expansion = new MaterialExpansion(value, m_expansion.MaterialTemperature); }
        }

        /// <summary>
        /// Takes a new material temperature and returns the expansion it gives.
        /// </summary>
        public Reading Update(Reading materialTemperature)
        {
            var expansion = new MaterialExpansion(m_expansion.Coefficient, materialTemperature);
            m_expansion = expansion;
            return expansion.Reading;
        }

        public override double Process(double value)
        {
            return base.Process(value) / (1.0 + m_expansion.Reading.ValueOf);
        }
    }
}
