namespace Meltazo.IO.Usb {
  using System;
  using System.Runtime.InteropServices;

  /// <summary>
  /// Driver information
  /// </summary>
  [StructLayout(LayoutKind.Sequential)]
  public struct UsbIODriverInfo {

    /// <summary>
    /// Refer to <see cref="ApiVersion">ApiVersion</see>
    /// </summary>
    private UInt16 m_apiVersion;
    /// <summary>
    /// Refer to <see cref="DriverVersion">DriverVersion</see>
    /// </summary>
    private UInt16 m_driverVersion;
    /// <summary>
    /// Kept only for layout; it has no property, yet removing it would shift m_flags and corrupt
    /// the flags read from the driver.
    /// </summary>
    private UInt32 m_driverBuildNumber;
    /// <summary>
    /// Refer to <see cref="IsDemoVersion">IsDemoVersion</see>
    /// and <see cref="IsLightVersion">IsLightVersion</see>
    /// and <see cref="IsCheckedBuild">IsCheckedBuild</see>
    /// </summary>
    private UsbIODriverInfoTypes m_flags;

    #region Properties

    /// <summary>
    /// Gets the version number of supported API functions times 100.
    /// </summary>
    public UInt16 ApiVersion {
      // Version times 100, so 210 means 2.10; compare as integers rather than dividing.
      get { return this.m_apiVersion; }
    }


    /// <summary>
    /// Gets the version number of the current driver instance times
    /// 100.
    /// </summary>
    public UInt16 DriverVersion {
      get { return this.m_driverVersion; }
    }


    /// <summary>
    /// Gets a value indicating whether the driver operates in demo mode.
    /// </summary>
    public Boolean IsDemoVersion {
      // Marshalled as one byte when called across the interop boundary, not as the default
      // four-byte Boolean.
      [return: MarshalAs(UnmanagedType.U1)]
      get { return (this.m_flags & UsbIODriverInfoTypes.DemoVersion) != 0; }
    }


    /// <summary>
    /// Gets a value indicating whether the driver supports reduced set of
    /// functions.
    /// </summary>
    public Boolean IsLightVersion {
      [return: MarshalAs(UnmanagedType.U1)]
      get { return (this.m_flags & UsbIODriverInfoTypes.LightVersion) != 0; }
    }


    /// <summary>
    /// Gets a value indicating whether the driver contains debug code.
    /// </summary>
    public Boolean IsCheckedBuild {
      [return: MarshalAs(UnmanagedType.U1)]
      get { return (this.m_flags & UsbIODriverInfoTypes.CheckedBuild) != 0; }
    }

    #endregion

  }


}
