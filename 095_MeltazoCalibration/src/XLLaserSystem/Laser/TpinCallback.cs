using Meltazo.Calibration;

namespace Meltazo.Calibration.XLLaserSystem.Laser
{
    /// <summary>
    /// Represents the method that will handle the TPIN notification.
    /// </summary>
    /// <param name="value">The <see cref="XLTriggerRecord"></see> of the trigger.</param>
    public delegate void TpinCallback(XLTriggerRecord value);
}
