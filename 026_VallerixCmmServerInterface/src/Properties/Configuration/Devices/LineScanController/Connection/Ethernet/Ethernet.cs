namespace Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.LineScanController.Connection.Ethernet
{
    public class Ethernet : Base.Ethernet.Ethernet
    {
        public Ethernet()
        {
            // This six-part value is not a dotted IPv4 address; port 0 goes with it.
            ip = "5.25.232.178.1.1";    // IP acquired from device to Comm with device
            port = 0;
        }
        public override string ToString()
        {
            // Shows only the ip, not the base formatting.
            return "Ethernet: " + ip;
        }
    }
}
