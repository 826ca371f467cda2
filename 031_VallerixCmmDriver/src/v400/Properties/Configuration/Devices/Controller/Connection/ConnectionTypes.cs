/*
 * Connection kinds a controller can use, including an offline mode.
 */
namespace Vallerix.Cmm.Driver.v400.Properties.Configuration.Devices.Controller.Connection
{
  public enum ConnectionTypes
  {
    Rs232 = 0,
    Ethernet = 1,
    OffLine = 2
  }
}
