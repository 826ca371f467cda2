/*
 * Holds the fixed English texts that DeviceStream gives to the exceptions it throws. Unlike the
 * Resources class of Meltazo.IO, these are const strings, so the compiler copies each text into
 * the code that uses it and no ResourceManager or culture is consulted at run time.
 */
namespace Meltazo.IO
{
    /// <summary>
    /// Messages of the exceptions that DeviceStream throws.
    /// </summary>
    internal static class DeviceStreamResources
    {
        /// <summary>
        /// This and Arg_HandleNotSync cover the two opposite mismatches between the way a handle
        /// was opened and the mode in which the stream was asked to use it.
        /// </summary>
        internal const string Arg_HandleNotAsync = "The handle was not opened for asynchronous I/O, or it is already bound.";
        internal const string Arg_HandleNotSync = "The handle was opened asynchronously but the stream expects synchronous I/O.";
        internal const string Arg_InvalidHandle = "Invalid handle.";
        internal const string Arg_WrongAsyncResult = "The IAsyncResult object was not returned from the corresponding asynchronous method on this class.";
        /// <summary>
        /// Each null-argument message names the parameter it guards, so the text alone shows which
        /// argument was missing.
        /// </summary>
        internal const string ArgumentNull_Buffer = "Buffer cannot be null.";
        internal const string ArgumentNull_Path = "Path cannot be null.";
        internal const string ArgumentOutOfRange_Enum = "Enum value was out of legal range.";
        internal const string ArgumentOutOfRange_NeedNonNegNum = "Non-negative number required.";
        internal const string Argument_EmptyPath = "Empty path name is not legal.";
        /// <summary>
        /// One message covers two cases: an offset that lies past the end of the array, and an
        /// offset plus count that runs beyond it.
        /// </summary>
        internal const string Argument_InvalidOffLen = "Offset and length were out of bounds for the array or count is greater than the number of elements from index to the end of the source collection.";
        internal const string EOF_ReadBeyondEOF = "Unable to read beyond the end of the stream.";
        internal const string IO_BindHandleFailed = "BindHandle for the thread pool failed on this handle.";
        internal const string IO_FileTooLongOrHandleNotSync = "IO operation will not work. Most likely the file will become too long or the handle was not opened to support synchronous IO operations.";
        internal const string IndexOutOfRange_IORaceCondition = "Probable I/O race condition detected while copying memory.";
        /// <summary>
        /// There is one message for each of the three kinds of overlapped request, read, write and
        /// control, that DeviceStreamAsyncResult describes.
        /// </summary>
        internal const string InvalidOperation_EndControlCalledMultiple = "EndControl can only be called once for each asynchronous operation.";
        internal const string InvalidOperation_EndReadCalledMultiple = "EndRead can only be called once for each asynchronous operation.";
        internal const string InvalidOperation_EndWriteCalledMultiple = "EndWrite can only be called once for each asynchronous operation.";
        internal const string InvalidOperation_UnexpectedCall = "The call was not expected for a stream opened for synchronous I/O.";
        internal const string NotSupported_UnreadableStream = "Stream does not support reading.";
        internal const string NotSupported_UnseekableStream = "Stream does not support seeking.";
        internal const string NotSupported_UnwritableStream = "Stream does not support writing.";
        internal const string ObjectDisposed_StreamClosed = "Cannot access a closed Stream.";
    }
}
