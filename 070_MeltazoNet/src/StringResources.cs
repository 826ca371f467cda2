/*
 * Supplies the library's exception messages as read-only static properties that return fixed
 * English literals. Callers write StringResources.Name, and no resource lookup happens.
 */
namespace Meltazo.Net
{
    /// <summary>
    /// Message texts used by the library.
    /// </summary>
    internal static class StringResources
    {
        /// <summary>
        /// Each getter returns a string literal, so every read gives the same interned instance.
        /// </summary>
        public static string Argument_TypeIncorrect
        {
            get { return "Unable to cast argument to expected type."; }
        }

        /// <summary>
        /// Argument_InvalidOffsetLength and Argument_InvalidOffLen return the same text, so either
        /// name yields an identical message.
        /// </summary>
        public static string Argument_InvalidOffsetLength
        {
            get { return "Invalid offset length."; }
        }

        public static string Argument_InvalidOffLen
        {
            get { return "Invalid offset length."; }
        }

        public static string Argument_InvalidSerialPort
        {
            get { return "Invalid serial port."; }
        }

        /// <summary>
        /// Used by the DeviceIOControl handle constructor when the handle is closed or invalid.
        /// </summary>
        public static string Argument_FileHandleClosedOrInvalid
        {
            get { return "File handle is closed or invalid."; }
        }

        public static string InvalidOperation_InvalidSocketHandle
        {
            get { return "Socket handle is invalid."; }
        }

        public static string InvalidOperation_PortAlreadyOpen
        {
            get { return "Port is already open."; }
        }

        public static string InvalidOperation_PortNotOpen
        {
            get { return "Port is not open."; }
        }

        public static string InvalidOperation_CantBeSetWhenOpen
        {
            get { return "Can't be set when port open"; }
        }

        public static string InvalidOperation_Stopped
        {
            get { return "Instance is inactive."; }
        }

        public static string InvalidOperation_InBreakState
        {
            get { return "In break state."; }
        }

        public static string InvalidOperation_EndCalledTwice
        {
            get { return "End called twice."; }
        }

        public static string InvalidOperation_SetWaitEventFailed
        {
            get { return "Failed to set event wait handle."; }
        }

        public static string Argument_WrongAsyncResult
        {
            get { return "Wrong AsyncResult"; }
        }

        public static string Argument_SecurityException
        {
            get { return "The port name cannot start with ''."; }
        }

        public static string Argument_PortNameEmpty
        {
            get { return "The port name cannot be empty."; }
        }

        /// <summary>
        /// Message for BluetoothAddress's byte-array constructor when the array is not exactly six
        /// bytes long.
        /// </summary>
        public static string Argument_BadBluetoothAddress
        {
            get { return "An invalid Bluetooth address was specified."; }
        }

        public static string Argument_BlankAddress
        {
            get { return "A non-blank address must be specified."; }
        }

        /// <summary>
        /// The 16-character limit appears in this text only, so a change to the enforced limit must
        /// also update this message.
        /// </summary>
        public static string Argument_PassKeyTooLong
        {
            get { return "The pass key can be no larger than 16 characters."; }
        }

        public static string ArgumentOutOfRange_Enum
        {
            get { return "The argument is not in the set of permissible values."; }
        }

        public static string ArgumentOutOfRange_NeedNonNegNum
        {
            get { return "Non-negative number is required."; }
        }

        /// <summary>
        /// DeviceStream uses this when bufferSize is zero or negative.
        /// </summary>
        public static string ArgumentOutOfRange_NeedPosNum
        {
            get { return "Positive number is required."; }
        }

        /// <summary>
        /// Thrown as an IOException by DeviceIOControl after ThreadPool.BindHandle fails and the
        /// handle has been closed.
        /// </summary>
        public static string IO_BindHandleFailed
        {
            get { return "Failed to bind to handle."; }
        }

        public static string IO_CantSetRtsWithHandshaking
        {
            get { return "Can't set rts with handshaking set."; }
        }

        public static string IO_MaxBaudExceeded
        {
            get { return "Max baud rate exceeded."; }
        }

        public static string NotSupported_UnseekableStream
        {
            get { return "Not supported as stream is unseekable."; }
        }

        /// <summary>
        /// New messages follow the same form: a static property returning a literal.
        /// </summary>
        public static string Network_NoBluetoothRadio
        {
            get { return "No Bluetooth Radio present"; }
        }
    }
}
