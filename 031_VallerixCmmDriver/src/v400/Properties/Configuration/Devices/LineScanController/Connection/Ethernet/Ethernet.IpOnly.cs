/*
 * Keeps the line scan controller's IP string in a local field with a fixed starting value; the IP
 * getter and setter only touch that field, never the Cmc, and take no lock.
 */
using Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.LineScanController.Connection.Ethernet;

namespace Vallerix.Cmm.Driver.v400.Properties.Configuration.Devices.LineScanController.Connection.Ethernet
{
    internal class Ethernet : Property
    {
        private string _value = "5.25.232.178.1.1"; 
        public Ethernet(Vallerix.Cmm.Driver.Devices.Cmc cmc):base(cmc)
        {

        }

        public string IP
        {
            get
            {
                return _value;
            }
            set
            {
                _value = value;
            }
        }
    }
}
