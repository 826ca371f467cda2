namespace Meltazo.Calibration.Devices.XL
{
    using System.Diagnostics.CodeAnalysis;

    /// <summary>
    /// Describes XL-80 packet increment.
    /// </summary>
    [SuppressMessage("Microsoft.Performance", "CA1815:OverrideEqualsAndOperatorEqualsOnValueTypes")]
    public struct XLPacketIncrement
    {
        /// <summary>
        /// Gets or sets the position.
        /// </summary>
        public int Position { get; set; }

        /// <summary>
        /// Gets or sets the trigger kind.
        /// </summary>
        public XLTriggerKind TriggerKind { get; set; }

        /// <summary>
        /// Gets or sets the trigger time.
        /// </summary>
        public int TriggerTime { get; set; }
    }
}
