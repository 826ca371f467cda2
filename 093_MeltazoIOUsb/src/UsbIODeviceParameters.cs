namespace Meltazo.IO.Usb {
  using System;
  using System.Runtime.InteropServices;

  /// <summary>
  /// Device parameters limits
  /// </summary>
  [StructLayout(LayoutKind.Sequential)]
  public struct UsbIODeviceParameters {

    /// <summary>
    /// Refer to <see cref="Options">Options</see>
    /// </summary>
    private UsbIODeviceOptions m_options;
    /// <summary>
    /// Refer to <see cref="RequestTimeout">RequestTimeout</see>
    /// </summary>
    private UInt32 m_requestTimeout;

    #region Properties

    /// <summary>
    /// Gets or sets a value indicating the device operation options.
    /// </summary>
    public UsbIODeviceOptions Options {
      // Options and timeout are read and written together as one block, so the field order must
      // stay as declared.
      get { return this.m_options; }
      set { this.m_options = value; }
    }


    /// <summary>
    /// Gets or sets a value indicating the timeout value (in milliseconds)
    /// to complete control requests.
    /// </summary>
    public UInt32 RequestTimeout {
      // In milliseconds; the value is not range-checked here, so zero is passed as is.
      get { return this.m_requestTimeout; }
      set { this.m_requestTimeout = value; }
    }

    #endregion

  }


}
