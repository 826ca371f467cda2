namespace Meltazo.IO.Usb {
  using System;
  using System.Runtime.InteropServices;

  /// <summary>
  /// Device information
  /// </summary>
  [StructLayout(LayoutKind.Sequential)]
  public struct UsbIODeviceInfo {


    /// <summary>
    /// Refer to <see cref="IsHighSpeed">IsHighSpeed</see>
    /// </summary>
    private UsbIODeviceInfoSettings m_flags;

    /// <summary>
    /// Number of open handles to this device
    /// </summary>
    /// <remarks>Refer to <see cref="OpenCount">OpenCount</see></remarks>
    private UInt32 m_openCount;

    /// <summary>
    /// Reserved for future use, do not use.
    /// </summary>
    private UInt32 reserved1;

    /// <summary>
    /// Reserved for future use, do not use.
    /// </summary>
    private UInt32 reserved2;

    #region Properties

    /// <summary>
    /// Gets a value indicating whether device is connected via a hi-speed
    /// bus.
    /// </summary>
    public Boolean IsHighSpeed {
      // Tests one bit of the flags; other bits set in m_flags are ignored.
      [return: MarshalAs(UnmanagedType.U1)]
      get { return (this.m_flags & UsbIODeviceInfoSettings.HighSpeed) != 0; }
    }


    /// <summary>
    /// Gets a value indicating the number of open handles to this device.
    /// </summary>
    public UInt32 OpenCount {
      // The reserved words must stay so the struct size matches what the driver fills in.
      get { return this.m_openCount; }
    }

    #endregion


  }


}
