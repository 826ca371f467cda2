/*
 * Enumerates message answers numbered 0 to 7; the numbers cross COM as they are, so renumbering
 * breaks callers.
 */
namespace Tangram
{
    using System;
    using System.Runtime.InteropServices;

    [Guid("83B80D67-3C03-4683-AFDA-D459B55D2E1E")]
    public enum MessageAnswer
    {
        None = 0,
        Ok = 1,
        Cancel = 2,
        Abort = 3,
        Retry = 4,
        Ignore = 5,
        Yes = 6,
        No = 7
    }
}
