/*
 * Event data pairing a warning text with the device it concerns. Both values are set once by the
 * constructor, which takes the warning first.
 */
using System;

namespace Meltazo.Calibration.Jalvifen.Infrastructure
{
    public class WarningEventArgs : EventArgs
    {
        public WarningEventArgs(string warning, string device)
        {
            Device = device;
            Warning = warning;
        }

        public string Device { get; private set; }
        public string Warning { get; private set; }
    }
}
