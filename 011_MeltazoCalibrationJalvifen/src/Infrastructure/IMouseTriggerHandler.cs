/*
 * Switches a mouse hook on or off and reports whether it's enabled.
 */
using System.Windows;

namespace Meltazo.Calibration.Jalvifen.Infrastructure
{
    public interface IMouseTriggerHandler
    {
        void Dispose();

        void EnableMouseHook(bool enable);

        bool IsEnabled { get; }
    }
}
