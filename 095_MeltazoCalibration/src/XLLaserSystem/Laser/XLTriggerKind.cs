namespace Meltazo.Calibration.XLLaserSystem.Laser
{
    /// <summary>
    /// Encapsulates the XL trigger kinds.
    /// </summary>
    public enum XLTriggerKind
    {
        /// <summary>
        /// No trigger.
        /// </summary>
        None = 0,
        /// <summary>
        /// Slow trigger.
        /// </summary>
        Slow = 1,
        /// <summary>
        /// Fast trigger,
        /// </summary>
        Fast = 2,
        /// <summary>
        /// Double trigger.
        /// </summary>
        Double = 3,
    }
}
