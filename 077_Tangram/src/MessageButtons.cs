/*
 * Enumerates message button sets, numbered 0 to 5, so every value fits in the low four bits.
 */
namespace Tangram
{
    using System;
    using System.Runtime.InteropServices;

    [Guid("A3DE096A-AF85-407E-80D2-9D8D1EF95164")]
    public enum MessageButtons
    {
        OKOnly = 0,
        OkCancel = 1,
        AbortRetryIgnore = 2,
        YesNoCancel = 3,
        YesNo = 4,
        RetryCancel = 5
    }
}
