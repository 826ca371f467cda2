namespace Meltazo.IO.Usb {
  using System;
  using System.Runtime.InteropServices;

  /// <summary>
  /// The UsbIOBandwidthInfo structure contains information about the
  /// available and consumed bandwidth resources.
  /// </summary>
  [StructLayout(LayoutKind.Sequential)]
  public struct UsbIOBandwidthInfo {

    /// <summary>
    /// Refer to <see cref="TotalBandwidth">TotalBandwidth</see>
    /// </summary>
    private UInt32 m_totalBandwidth;
    /// <summary>
    /// Refer to <see cref="ConsumedBandwidth">ConsumedBandwidth</see>
    /// </summary>
    private UInt32 m_consumedBandwidth;

    /// <summary>
    /// Reserved, do not use
    /// </summary>
    private UInt32 m_reserved1;
    /// <summary>
    /// Reserved, do not use
    /// </summary>
    private UInt32 m_reserved2;

    #region Properties

    /// <summary>
    /// Gets the current total bandwidth in bytes per frame.
    /// </summary>
    public UInt32 TotalBandwidth {
      // Both values are bytes per frame, so Total minus Consumed gives the remaining budget in the
      // same unit.
      get { return this.m_totalBandwidth; }
    }


    /// <summary>
    /// Gets the current bandwidth consumed by the instance in bytes per
    /// frame.
    /// </summary>
    public UInt16 ConsumedBandwidth {
      // Only the low 16 bits are returned; a consumed value of 65536 or more would read as its
      // remainder modulo 65536.
      get { return (UInt16)this.m_consumedBandwidth; }
    }

    #endregion

  }


}
