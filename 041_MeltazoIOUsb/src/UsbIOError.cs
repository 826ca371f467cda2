/*
 * Maps raw 32-bit result codes to named USB I/O error values. The enum lists the known codes.
 * CheckError turns any HResult, such as the one on an IOException caught in WritePipe.Write, into
 * a value of that enum. It returns None for every input whose top three bits are not all set.
 * Callers then compare the result with members such as StallPid or EndpointHalted to choose a
 * recovery step.
 */
using System;

namespace Meltazo.IO.Usb
{
    /// <summary>
    /// Backed by Int32 so that each member converts directly to and from an HResult. The
    /// hexadecimal constants need unchecked because, read as unsigned literals, they exceed
    /// Int32.MaxValue. Canceled and the four isochronous members after it share the value
    /// 0xE0070000. A code with that value therefore equals all five, and a switch can give only one
    /// of them a case label.
    /// </summary>
    public enum UsbIOErrorCode : Int32
    {
        /// <summary>
        /// CheckError returns None for every code it does not treat as an error, including a
        /// success value of zero.
        /// </summary>
        None = 0,

        /// <exclude />
        Crc = unchecked((Int32)0xE0070001),

        /// <exclude />
        BitStuff = unchecked((Int32)0xE0070002),

        /// <exclude />
        DataToggleMismatch = unchecked((Int32)0xE0070003),

        /// <exclude />
        StallPid = unchecked((Int32)0xE0070004),

        /// <exclude />
        DeviceNotResponding = unchecked((Int32)0xE0070005),

        /// <exclude />
        PidCheckFailure = unchecked((Int32)0xE0070006),

        /// <exclude />
        UnexpectedPid = unchecked((Int32)0xE0070007),

        /// <exclude />
        DataOverrun = unchecked((Int32)0xE0070008),

        /// <exclude />
        DataUnderrun = unchecked((Int32)0xE0070009),

        /// <exclude />
        Reserved1 = unchecked((Int32)0xE007000A),

        /// <exclude />
        Reserved2 = unchecked((Int32)0xE007000B),

        /// <exclude />
        BufferOverrun = unchecked((Int32)0xE007000C),

        /// <exclude />
        BufferUnderrun = unchecked((Int32)0xE007000D),

        /// <exclude />
        NotAccessed = unchecked((Int32)0xE007000F),

        /// <exclude />
        Fifo = unchecked((Int32)0xE0070010),

        /// <exclude />
        XactError = unchecked((Int32)0xE0070011),

        /// <exclude />
        BabbleDetected = unchecked((Int32)0xE0070012),

        /// <exclude />
        DataBufferError = unchecked((Int32)0xE0070013),

        /// <exclude />
        EndpointHalted = unchecked((Int32)0xE0070030),

        /// <exclude />
        NoMemory = unchecked((Int32)0xE0070100),

        /// <exclude />
        InvalidUrbFunction = unchecked((Int32)0xE0070200),

        /// <exclude />
        UsbdInvalidParameter = unchecked((Int32)0xE0070300),

        /// <exclude />
        ErrorBusy = unchecked((Int32)0xE0070400),

        /// <exclude />
        RequestFailed = unchecked((Int32)0xE0070500),

        /// <exclude />
        InvalidPipeHandle = unchecked((Int32)0xE0070600),

        /// <exclude />
        NoBandwidth = unchecked((Int32)0xE0070700),

        /// <exclude />
        InternalHostControllerError = unchecked((Int32)0xE0070800),

        /// <exclude />
        ErrorShortTransfer = unchecked((Int32)0xE0070900),

        /// <exclude />
        BadStartFrame = unchecked((Int32)0xE0070A00),

        /// <exclude />
        IsochronousRequestFailed = unchecked((Int32)0xE0070B00),

        /// <exclude />
        FrameControlOwned = unchecked((Int32)0xE0070C00),

        /// <exclude />
        FrameControlNotOwned = unchecked((Int32)0xE0070D00),

        /// <exclude />
        NotSupported = unchecked((Int32)0xE0070E00),

        /// <exclude />
        InvalidConfigurationDescriptor = unchecked((Int32)0xE0070F00),

        /// <exclude />
        InsufficientResources = unchecked((Int32)0xE8071000),

        /// <exclude />
        UsbdSetConfigurationFailed = unchecked((Int32)0xE0072000),

        /// <exclude />
        UsbdBufferTooSmall = unchecked((Int32)0xE0073000),

        /// <exclude />
        UsbdInterfaceNotFound = unchecked((Int32)0xE0074000),

        /// <exclude />
        InvalidPipeFlags = unchecked((Int32)0xE0075000),

        /// <exclude />
        UsbdTimeout = unchecked((Int32)0xE0076000),

        /// <exclude />
        DeviceGone = unchecked((Int32)0xE0077000),

        /// <exclude />
        StatusNotMapped = unchecked((Int32)0xE0078000),

        /// <exclude />
        Canceled = unchecked((Int32)0xE0070000),

        /// <exclude />
        IsochronousNotAccessedByHostController = unchecked((Int32)0xE0070000),

        /// <exclude />
        IsochronousTransferDescriptorError = unchecked((Int32)0xE0070000),

        /// <exclude />
        IsochronousNotAccessedLateUsbPort = unchecked((Int32)0xE0070000),

        /// <exclude />
        IsochronousNotAccessedLate = unchecked((Int32)0xE0070000),

        /// <exclude />
        Failed = unchecked((Int32)0xE0071000),

        /// <exclude />
        InvalidInBuffer = unchecked((Int32)0xE0071001),

        /// <exclude />
        InvalidOutBuffer = unchecked((Int32)0xE0071002),

        /// <exclude />
        OutOfMemory = unchecked((Int32)0xE0071003),

        /// <exclude />
        PendingRequests = unchecked((Int32)0xE0071004),

        /// <exclude />
        AlreadyConfigured = unchecked((Int32)0xE0071005),

        /// <exclude />
        NotConfigured = unchecked((Int32)0xE0071006),

        /// <exclude />
        OpenPipes = unchecked((Int32)0xE0071007),

        /// <exclude />
        AlreadyBound = unchecked((Int32)0xE0071008),

        /// <exclude />
        NotBound = unchecked((Int32)0xE0071009),

        /// <exclude />
        DeviceNotPresent = unchecked((Int32)0xE007100A),

        /// <exclude />
        ControlNotSupported = unchecked((Int32)0xE007100B),

        /// <exclude />
        Timeout = unchecked((Int32)0xE007100C),

        /// <exclude />
        InvalidRecipient = unchecked((Int32)0xE007100D),

        /// <exclude />
        InvalidType = unchecked((Int32)0xE007100E),

        /// <exclude />
        InvalidIoctl = unchecked((Int32)0xE007100F),

        /// <exclude />
        InvalidDirection = unchecked((Int32)0xE0071010),

        /// <exclude />
        TooManyIsochronousPackets = unchecked((Int32)0xE0071011),

        /// <exclude />
        PoolEmpty = unchecked((Int32)0xE0071012),

        /// <exclude />
        PipeNotFound = unchecked((Int32)0xE0071013),

        /// <exclude />
        InvalidIsochronousPacket = unchecked((Int32)0xE0071014),

        /// <exclude />
        OutOfAddressSpace = unchecked((Int32)0xE0071015),

        /// <exclude />
        InterfaceNotFound = unchecked((Int32)0xE0071016),

        /// <exclude />
        InvalidDeviceState = unchecked((Int32)0xE0071017),

        /// <exclude />
        UsbIOInvalidParameter = unchecked((Int32)0xE0071018),

        /// <exclude />
        DemoExpired = unchecked((Int32)0xE0071019),

        /// <exclude />
        InvalidPowerState = unchecked((Int32)0xE007101A),

        /// <exclude />
        PowerDown = unchecked((Int32)0xE007101B),

        /// <exclude />
        VersionMismatch = unchecked((Int32)0xE007101C),

        /// <exclude />
        SetConfigurationFailed = unchecked((Int32)0xE007101D),

        /// <exclude />
        AdditionalEventSignaled = unchecked((Int32)0xE007101E),

        /// <exclude />
        InvalidProcess = unchecked((Int32)0xE007101F),

        /// <exclude />
        DeviceAcquired = unchecked((Int32)0xE0071020),

        /// <exclude />
        DeviceOpened = unchecked((Int32)0xE0071021),

        /// <exclude />
        VidRestriction = unchecked((Int32)0xE0071080),

        /// <exclude />
        IsochronousRestriction = unchecked((Int32)0xE0071081),

        /// <exclude />
        BulkRestriction = unchecked((Int32)0xE0071082),

        /// <exclude />
        EP0Restriction = unchecked((Int32)0xE0071083),

        /// <exclude />
        PipeRestriction = unchecked((Int32)0xE0071084),

        /// <exclude />
        PipeSizeRestriction = unchecked((Int32)0xE0071085),

        /// <exclude />
        ControlRestriction = unchecked((Int32)0xE0071086),

        /// <exclude />
        InterruptRestriction = unchecked((Int32)0xE0071087),
    }

    /// <exclude />
    public class UsbIOError
    {
        /// <exclude />
        public static UsbIOErrorCode CheckError(Int32 hr)
        {
            // The mask keeps hr only when its three top bits are all set, and otherwise gives 0.
            // Example: 0xE0070004 AND 0xE0000000 is 0xE0000000, so the value is kept and becomes
            // StallPid. For 0x80070005 the AND gives 0x80000000, which fails the test, so the
            // result is 0, which is None. A negative hr with only the top bit set is therefore
            // treated the same as success.
            Int32 hresult = ((hr & unchecked((Int32)0xE0000000)) == unchecked((Int32)0xE0000000))? hr : 0;

            // The cast accepts any Int32. A code that passes the mask but matches no member, such
            // as 0xE0071FFF, comes back as an unnamed enum value rather than failing, so compare
            // against members instead of expecting a defined name.
            UsbIOErrorCode code = unchecked((UsbIOErrorCode)hresult);

            // Throws for no input; zero and every non-error code both come back as None.
            return code;
        }
    }
}
