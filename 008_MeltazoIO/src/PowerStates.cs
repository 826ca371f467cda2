using System;

namespace Meltazo.IO
{
    /// <summary>
    /// Flags of the thread execution state that Power.SetThreadExecutionState sets.
    /// </summary>
    [Flags]
    public enum ExecutionStates : uint
    {
        SystemRequired = 0x00000001,
        DisplayRequired = 0x00000002,
        UserPresent = 0x00000004,
        AwayModeRequired = 0x00000040,
        Continuous = 0x80000000
    }

    /// <summary>
    /// The battery charge flags of the system power status.
    /// </summary>
    [Flags]
    public enum BatteryLevels : byte
    {
        High = 1,
        Low = 2,
        Critical = 4,
        Charging = 8,
        NoSystemBattery = 128,
        Unknown = 255
    }
}
