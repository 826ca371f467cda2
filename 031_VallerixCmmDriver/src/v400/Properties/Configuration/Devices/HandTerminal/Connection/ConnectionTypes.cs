/*
 * Connection kinds for a hand terminal: serial RS-232 or Ethernet.
 */
namespace Vallerix.Cmm.Driver.v400.Properties.Configuration.Devices.HandTerminal.Connection
{
  public enum ConnectionTypes
  {
    Rs232 = 0,
    Ethernet = 1
  }
}
