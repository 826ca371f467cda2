using System.Threading;
using Meltazo.Calibration.Instrumentation;
using Meltazo.IO.ChannelFilters;

namespace Meltazo.Calibration.XLLaserSystem.DX10Sdk
{
    /// <summary>
    /// The datum stage of the laser chain in the form this adaptor builds it: <see cref="Datum"/>
    /// takes the next reading as zero, and <see cref="IsDatumComplete"/> reports once that it was
    /// taken.
    /// </summary>
    internal class DatumDecorator : Meltazo.IO.ChannelDecorators.DatumDecorator
    {
        private int m_datumRequested;
        private int m_datumCompleted;

        public DatumDecorator(Instrument instrument, ChannelFilter postFilter)
            : base(postFilter)
        {
        }

        public void Datum()
        {
            Interlocked.Exchange(ref m_datumRequested, 1);
            ResetFilter();
        }

        /// <summary>
        /// True for the first query after a requested datum has been taken.
        /// </summary>
        public bool IsDatumComplete
        {
            get { return Interlocked.Exchange(ref m_datumCompleted, 0) == 1; }
        }

        public override double Process(double value)
        {
            bool pending = InternalIsResetPending;
            value = base.Process(value);
            if (pending && !InternalIsResetPending && Interlocked.Exchange(ref m_datumRequested, 0) == 1)
            {
                Interlocked.Exchange(ref m_datumCompleted, 1);
            }
            return value;
        }
    }
}
