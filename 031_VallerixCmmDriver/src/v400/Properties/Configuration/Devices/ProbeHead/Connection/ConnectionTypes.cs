/*
 * Connection kinds for a probe head: serial RS-232 or Ethernet.
 */
namespace Vallerix.Cmm.Driver.v400.Properties.Configuration.Devices.ProbeHead.Connection
{
  public enum ConnectionTypes
  {
    Rs232 = 0,
    Ethernet = 1
  }
}
