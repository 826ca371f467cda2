namespace Meltazo.IO.Usb
{
    using System;
    using System.Diagnostics;
    using System.Diagnostics.CodeAnalysis;
    using System.Globalization;
    using System.Runtime.Serialization;
    using System.Text;


    /// <summary>Represents errors that occur while accessing the Usb device class.
    /// </summary>
    [
      SuppressMessage(
        "Microsoft.Design",
        "CA1032:ImplementStandardExceptionConstructors",
        Justification = "This class requires the default constructor and HResult constructor as well.")
    ]
    [Serializable()]
    public class UsbIOException : IOException
    {
        #region constructors
        /// <summary>
        /// Initializes a new instance of the <see cref="UsbIOException"/> class with
        /// serialized data.
        /// </summary>
        /// <param name="info">The <see cref="SerializationInfo"/> object that holds the
        /// serialized object data about the exception being thrown.
        /// </param>
        /// <param name="context">The System.Runtime.Serialization.StreamingContext object
        /// that contains contextual information about the source or destination.
        /// </param>
		[SuppressMessage("Microsoft.Reliability", "CA2006:UseSafeHandleToEncapsulateNativeResources", Justification = "Not applicable to NET 2.0", MessageId = "HResult")]
        protected UsbIOException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }


        /// <summary>
        /// Initializes a new instance of the <see cref="UsbIOException"/> class using the
        /// specified message.
        /// </summary>
        [SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors", Justification = "Object is not published.")]
        public UsbIOException(string message):base(message)
        {
        }


        /// <summary>
        /// Initializes a new instance of the <see cref="UsbIOException"/> class using the
        /// specified message and the HRESULT value and transferred byte count of the inner exception.
        /// </summary>
        /// <param name="message">A message summary for the exception.</param>
        /// <param name="innerException">The exception that caused this.  Saves separate code from checking hresult.</param>
        [SuppressMessage("Microsoft.Reliability", "CA2006:UseSafeHandleToEncapsulateNativeResources", Justification = "Not applicable to NET 2.0", MessageId = "HResult")]
        [SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors", Justification = "Object is not published.")]
        public UsbIOException(string message, IOException innerException):base(message, innerException)
        {
            if (innerException != null)
            {
                HResult = innerException.HResult;
                BytesTransferred = innerException.BytesTransferred;
            }
        }


        /// <summary>
        /// Initializes a new instance of the <see cref="UsbIOException"/> class using the
        /// specified message and inner exception.
        /// </summary>
        /// <param name="message">A message describing the exception.</param>
        /// <param name="innerException">The nested exception.</param>
        public UsbIOException(string message, Exception innerException) : base(message, innerException)
        {
        }


        /// <summary>
        /// Initializes a new instance of the <see cref="UsbIOException"/> class using the
        /// default values.
        /// </summary>
        public UsbIOException()
        {
        }
        #endregion

        #region public interface
        /// <summary>Support re - throw see <see cref="Exceptions.ThrowIOException"/>.
        /// </summary>
		[SuppressMessage("Microsoft.Reliability", "CA2006:UseSafeHandleToEncapsulateNativeResources", Justification = "Not applicable to NET 2.0", MessageId = "HResult")]
		[SuppressMessage("Microsoft.Reliability", "CA2000:DisposeObjectsBeforeLosingScope", Justification = "Rethrows current exception.")]
		[SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0", Justification = "Validated in body")]
        public static void ThrowUsbIOError(IOException exception)
        {
            string message = null;

            if(exception == null)
            {
                return;
            }

#if DEBUG
			int hresult = exception.HResult;
			Debug.WriteLine(exception.Message + " 0x" + hresult.ToString("X8", CultureInfo.InvariantCulture));
#endif

            if ((exception.HResult & (int)UsbIOError.SystemErrorMask) == (int)UsbIOError.SystemErrorMask)
            {
                message = FormatUsbIOErrorMessage((Meltazo.IO.Usb.UsbIOError)exception.HResult);
                throw new UsbIOException(message, exception);
            }
            else
            {
                throw exception;
            }
        }
        #endregion


        #region utility
        /// <summary>Checks for a driver infrastructure error.</summary>
        [SuppressMessage("Microsoft.Design", "CA1024:UsePropertiesWhereAppropriate", Justification = "Returns error details based on HResult.")]
        public static UsbIOError CheckError(int hr)
        {
            if ((hr & (int)UsbIOError.SystemErrorMask) != (int)UsbIOError.SystemErrorMask)
            {
                return UsbIOError.None;
            }

            return (UsbIOError) hr;
        }
        #endregion


        #region attributes
        /// <summary>Converts the HRESULT of this exception to a <see cref="UsbIOError"/> value.</summary>
        /// <seealso cref="Error"/>
        public UsbIOError Error
        {
            get { return CheckError(HResult); }
        }
        #endregion


        #region utility
        /// <summary>Format a message from a specified error code of the
        /// <see cref="HResult"/> member.
        /// </summary>
        /// <returns>A string that describes a specified <see cref="UsbIOError"/> value.</returns>
        private static string FormatUsbIOErrorMessage(UsbIOError error)
        {
            StringBuilder builder = null;

            builder = new StringBuilder();
            builder.Append("UsbIO error: " + error.ToString());
            return builder.ToString();
        }
        #endregion
    }
}
