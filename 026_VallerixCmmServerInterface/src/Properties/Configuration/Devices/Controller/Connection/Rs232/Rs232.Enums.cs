/*
 * Serial-port mode and protocol enums; each puts Unknown at -1 before named members counting from
 * 0, so SPM3 and P3 equal 3.
 */
namespace Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.Controller.Connection.Rs232
{
    #region SerialPortModes enum

    public enum SerialPortModes
    {
        Unknown = -1,
        SPM0 = 0,
        SPM1,
        SPM2,
        SPM3
    }

    #endregion

    #region Protocols enum

    public enum Protocols
    {
        Unknown = -1,
        P0 = 0,
        P1,
        P2,
        P3
    }

    #endregion
}
