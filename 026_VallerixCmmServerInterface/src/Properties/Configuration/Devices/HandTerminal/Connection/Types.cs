/*
 * Hand terminal connection kinds: Rs232 is 0 and Ethernet is 1.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.HandTerminal.Connection
{
    public enum Types
    {
        Rs232,
        Ethernet
    }
}
