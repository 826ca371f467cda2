/*
 * Corrects a probe point, or converts a deflection into a position offset, with IsAvailable to
 * query first.
 */
using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Cmm.Server.Devices.Interface;

namespace Vallerix.Cmm.Server.Calibration
{
    public interface IScanCompensator
    {
        bool IsAvailable();
        tProbePoint CompensatePoint(ref tProbePoint point);

        tCmcPosition GetOffset(tDeflection deflection);
    }
}
