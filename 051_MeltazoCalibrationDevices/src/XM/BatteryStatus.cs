/*
 * The flags combine, so ExternalPsu together with BatteryLow gives 3.
 */
using System;

namespace Meltazo.Calibration.Devices.XM
{
    [Flags]
    public enum BatteryStatus
    {
        None = 0,
        ExternalPsu = 1,
        BatteryLow = 2,
        NoBattery = 4
    }
}
