/*
 * Mouse trigger kinds; None is zero, so it is the enum's default.
 */
namespace Meltazo.Calibration.Jalvifen.Infrastructure
{
    public enum MouseTriggerEventKind
    {
        None = 0x0000,
        LeftButtonDown = 0x0201,
        RightButtonDown = 0x0204,
        MouseMiddleButton = 0x0207
    }
}
