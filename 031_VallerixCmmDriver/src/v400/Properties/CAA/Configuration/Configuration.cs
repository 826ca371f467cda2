/*
 * Exposes the CAA enable setting through an Enable object built once from the shared cmc and
 * returned by the Enable property.
 */
using Vallerix.Cmm.Driver.Devices;

namespace Vallerix.Cmm.Driver.v400.Properties.CAA.Configuration
{
	class Configuration : Property
	{
        private Enable.Enable _enable;
		public Configuration(Vallerix.Cmm.Driver.Devices.Cmc cmc)
			: base(cmc)
		{
            _enable = new Enable.Enable(cmc);
		}

        public Enable.Enable Enable
        {
            get
            {
                return _enable;
            }
        }       
	}
}
