/*
 * Groups the scanning parameters. Speed and acceleration follow the ParamNumber pattern of Max
 * plus Act, and sit alongside the probe-points-per-second value and a ProbeResponseScan
 * sub-object. The constructor builds all four once from the same Cmc, and each getter returns its
 * stored instance unchanged.
 */
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.ScanPar;

namespace Vallerix.Cmm.Driver.v400.Properties.Tool.ScanPar
{
    internal class ScanPar: Property
    {
        private Speed.Speed _speed;
        private Accel.Accel _accel;
        private ProbePointsPerSecond.ProbePointsPerSecond _probepointspersecond;
        private ProbeResponseScan.ProbeResponseScan _proberesponsescan;

        /// <summary>
        /// Speed, Accel and ProbePointsPerSecond all lock this same Cmc, so their reads and writes
        /// are serialized against each other.
        /// </summary>
        public ScanPar(Vallerix.Cmm.Driver.Devices.Cmc cmc): base(cmc)
        {
            _speed = new Speed.Speed(cmc);
            _accel = new Accel.Accel(cmc);
            _probepointspersecond = new ProbePointsPerSecond.ProbePointsPerSecond(cmc);
            _proberesponsescan = new ProbeResponseScan.ProbeResponseScan(cmc);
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
        
        public ProbePointsPerSecond.ProbePointsPerSecond ProbePointsPerSecond
        {
            get
            {
                return _probepointspersecond;
            }
        }

        public ProbeResponseScan.ProbeResponseScan ProbeResponseScan
        {
            get
            {
                return _proberesponsescan;
            }
        }
    }
}
