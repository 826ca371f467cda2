/*
 * Sample-rate choices whose rates fall as the value rises, from 20 MHz at 0 down to 4 kHz at 3.
 * IXM60Proxy.SetFilterConfiguration takes one of these together with an ExponentialFilterTap.
 */
using System.Diagnostics.CodeAnalysis;

namespace Meltazo.Calibration.Devices.XM
{
    public enum DecimationFactor
    {
        /// <summary>
        /// Value 0 is the fastest rate named here, so a zero-initialised DecimationFactor selects
        /// 20 MHz.
        /// </summary>
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "20MHz", Justification = "There is a dot between the parts so Pascal casing is correct.")]
        Sample20MHz = 0,
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "78kHz", Justification = "There is a dot between the parts so Pascal casing is correct.")]
        Sample78kHz = 1,
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "19kHz", Justification = "There is a dot between the parts so Pascal casing is correct.")]
        Sample19kHz = 2,
        [SuppressMessage("Microsoft.Naming", "CA1709:IdentifiersShouldBeCasedCorrectly", MessageId = "4kHz", Justification = "There is a dot between the parts so Pascal casing is correct.")]
        Sample4kHz = 3
    }
}
