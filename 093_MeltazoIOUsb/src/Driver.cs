/*
 * Holds the I/O control codes that the USBIO wrapper passes as the code argument of its Control
 * calls, for example BindPipe in EndpointBase and GetDescriptor in UsbIODevice. It also holds the
 * two-value flag enum.
 */
namespace Meltazo.IO.Usb
{
    /// <summary>
    /// The USBIO driver's I/O control codes.
    /// </summary>
    internal static class Driver
    {
        /// <summary>
        /// These hexadecimal literals are above int.MaxValue, so unchecked lets each one wrap into
        /// a negative int; callers cast a member straight to the int code argument.
        /// </summary>
        internal enum CommandCode
        {
            GetDescriptor = unchecked((int)0x80942006),
            ClearFeature = unchecked((int)0x80942010),
            GetStatus = unchecked((int)0x80942014),
            GetConfiguration = unchecked((int)0x80942018),
            SetConfiguration = unchecked((int)0x80942024),
            UnconfigureDevice = unchecked((int)0x80942028),
            ClassOrVendorInRequest = unchecked((int)0x80942032),
            ClassOrVendorOutRequest = unchecked((int)0x80942035),
            GetConfigurationInfo = unchecked((int)0x80942050),
            ResetDevice = unchecked((int)0x80942054),
            CyclePort = unchecked((int)0x80942070),
            BindPipe = unchecked((int)0x80942078),
            UnbindPipe = unchecked((int)0x8094207C),
            ResetPipe = unchecked((int)0x80942080),
            AbortPipe = unchecked((int)0x80942084),
            AcquireDevice = unchecked((int)0x809420C8),
            ReleaseDevice = unchecked((int)0x809420CC),
        }
    }

    /// <summary>
    /// State of a once-only request flag held in an int for Interlocked.
    /// </summary>
    internal enum EnabledDisabled
    {
        /// <summary>
        /// Zero is the default of a fresh int field, so a flag starts out Disabled without being
        /// set.
        /// </summary>
        Disabled = 0,
        Enabled = 1,
    }
}
