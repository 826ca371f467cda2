namespace Meltazo.IO.ChannelFilters
{
    /// <summary>
    /// Takes the first value after a reset as the datum and returns every value relative to it.
    /// </summary>
    public sealed class DatumFilter : ChannelFilter
    {
        private double m_datum;

        public override double Process(double value)
        {
            if (InternalIsResetPending)
            {
                m_datum = value;
                InternalIsResetPending = false;
            }
            return value - m_datum;
        }

        public override void ResetFilter()
        {
            InternalIsResetPending = true;
        }
    }

    /// <summary>
    /// Multiplies each value by a factor.
    /// </summary>
    public sealed class Multiplier : ChannelFilter
    {
        public Multiplier(double value)
        {
            Value = value;
        }

        public double Value { get; set; }

        public override double Process(double value)
        {
            return value * Value;
        }
    }
}
