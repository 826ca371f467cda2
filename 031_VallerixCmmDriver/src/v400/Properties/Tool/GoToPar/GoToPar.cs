/*
 * Groups the positioning-move speed and acceleration parameters; both are created once in the
 * constructor from the same Cmc, and the getters return those same instances.
 */
using Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.GoToPar;

namespace Vallerix.Cmm.Driver.v400.Properties.Tool.GoToPar
{
    internal class GoToPar: Property
    {
        private Speed.Speed _speed;
        private Accel.Accel _accel;

        public GoToPar(Vallerix.Cmm.Driver.Devices.Cmc cmc): base(cmc)
        {
            _speed = new Speed.Speed(cmc);
            _accel = new Accel.Accel(cmc);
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
    }
}
