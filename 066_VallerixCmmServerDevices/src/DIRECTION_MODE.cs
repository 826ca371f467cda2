/*
 * Declares two integer modes: Direction as 0 and Deflection as 1.
 */
using Vallerix.Cmm.Server.Devices.Interface;

namespace Vallerix.Cmm.Server.Devices
{
    public enum DIRECTION_MODE
    {
        Direction = 0,
        Deflection = 1
    }
}
