using System;

namespace Meltazo.Calibration.XLLaserSystem.Laser
{
    /// <summary>
    /// Encapsulates the overflows.
    /// </summary>
    [Flags]
    public enum XLOverflowKinds
    {
        /// <summary>
        /// None.
        /// </summary>
        None = 0,
        /// <summary>
        /// Counter.
        /// </summary>
        Counter = 0x0001,
        /// <summary>
        /// Differentiator.
        /// </summary>
        Differencer = 0x0002,
        /// <summary>
        /// Filter.
        /// </summary>
        Filter = 0x0004,
        /// <summary>
        /// Summer.
        /// </summary>
        Summer = 0x0008,
        /// <summary>
        /// Analog output.
        /// </summary>
        AnalogOutput = 0x0010,
        /// <summary>
        /// Quadrature output.
        /// </summary>
        QuadratureOutput = 0x0020,
    }
}
