/*
 * Groups the point-measurement parameters: speed, acceleration and retract sub-objects built once
 * from the same Cmc, plus a DebounceTime value read and written directly. The sub-objects work on
 * cmc.Modes.CNC, whereas DebounceTime lives in cmc.Options.Probe, yet both are guarded by the same
 * lock on the Cmc.
 */
namespace Vallerix.Cmm.Driver.v400.Properties.Tool.PtMeasPar
{
    internal class PtMeasPar: Property
    {
        private Speed.Speed _speed;
        private Accel.Accel _accel;
        private Retract.Retract _retract;

        public PtMeasPar(Vallerix.Cmm.Driver.Devices.Cmc cmc): base(cmc)
        {
            _speed = new Speed.Speed(cmc);
            _accel = new Accel.Accel(cmc);
            _retract = new Retract.Retract(cmc);
        }

        public Speed.Speed Speed
        {
            get
            {
                return _speed;
            }
        }

        public Accel.Accel Accel
        {
            get
            {
                return _accel;
            }
        }

        public Retract.Retract Retract
        {
            get
            {
                return _retract;
            }
        }

        public double DebounceTime
        {
            get
            {
                double theValue = 0;
                lock (cmc)
                {
                    theValue = cmc.Options.Probe.DebounceTime;
                }
                return theValue;
            }
            set
            {
                lock (cmc)
                {
                    cmc.Options.Probe.DebounceTime = value;
                }
            }
        }
    }
}
