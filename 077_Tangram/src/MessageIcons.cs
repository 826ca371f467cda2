/*
 * Icon values are multiples of 0x10, so if combined by bitwise OR they never overlap
 * MessageButtons values 0 to 5.
 */
namespace Tangram
{
    using System;
    using System.Runtime.InteropServices;

    [Guid("D4C9220E-0426-43CD-B1B1-1EA14CD3B49B")]
    public enum MessageIcons
    {
        Custom = 0,
        Critical = 0x10,
        Question = 0x20,
        Exclamation = 0x30,
        Information = 0x40
    }
}
