/*
 * Base for numeric parameters that read and write a shared Cmc device object; subclasses reach it
 * only through the protected cmc property set at construction.
 */
using Vallerix.Cmm.Driver.Devices;
using Vallerix.Cmm.Server.Interface;

namespace Vallerix.Cmm.Driver.v400
{
    public abstract class ParamNumber: Vallerix.Cmm.Server.Interface.ParamNumber
    {
        private Vallerix.Cmm.Driver.Devices.Cmc _cmc;

        public ParamNumber(Vallerix.Cmm.Driver.Devices.Cmc cmc)
        {
            _cmc = cmc;
        }

        protected Vallerix.Cmm.Driver.Devices.Cmc cmc
        {
            get
            {
                return _cmc;
            }
        }
    }
}
