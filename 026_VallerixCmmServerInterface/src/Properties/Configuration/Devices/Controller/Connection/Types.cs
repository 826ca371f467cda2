/*
 * Controller connection kinds without explicit values: Rs232 is 0, Ethernet 1 and OffLine 2.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection
{
    public enum Types
    {
        Rs232,
        Ethernet,
        OffLine
    }
}
