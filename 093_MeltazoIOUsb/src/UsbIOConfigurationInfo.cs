namespace Meltazo.IO.Usb {
  using System;
  using System.Runtime.InteropServices;

  /// <summary>
  /// Contains information about a configuration.
  /// </summary>
  [StructLayout(LayoutKind.Sequential)]
  public struct UsbIOConfigurationInfo {

    /// <summary>
    /// Refer to <see cref="NumberOfInterfaces">NumberOfInterfaces</see>
    /// </summary>
    private UInt32 m_numberOfInterfaces;
    /// <summary>
    /// Refer to <see cref="NumberOfPipes">NumberOfPipes</see>
    /// </summary>
    private UInt32 m_numberOfPipes;

    /// <summary>
    /// Refer to <see cref="get_InterfaceInfo">get_InterfaceInfo</see>
    /// </summary>
    [MarshalAs(UnmanagedType.ByValArray, SizeConst = 32)]
    private UsbIOInterfaceConfigurationInfo[] m_interfaceInfo;

    /// <summary>
    /// Refer to <see cref="get_PipeInfo">get_PipeInfo</see>
    /// </summary>
    [MarshalAs(UnmanagedType.ByValArray, SizeConst = 32)]
    private UsbIOPipeConfigurationInfo[] m_pipeInfo;

    #region Properties

    /// <summary>
    /// Gets the number of interfaces.
    /// </summary>
    public UInt32 NumberOfInterfaces {
      // Tells how many of the 32 interface slots are filled; slots past this count are still
      // present but hold no configured interface.
      get { return this.m_numberOfInterfaces; }
    }


    /// <summary>
    /// Gets the number pipes in the configuration.
    /// </summary>
    public UInt32 NumberOfPipes {
      get { return this.m_numberOfPipes; }
    }

    #endregion

    #region Methods

    /// <summary>
    /// Gets numbered interface's information.
    /// </summary>
    /// <param name="index">The interface number. Index should be in the range between zero and <see cref="NumberOfInterfaces">NumberOfInterfaces</see>-1.</param>
    /// <returns>Interface information structure.</returns>
    [System.Runtime.CompilerServices.SpecialName]
    public UsbIOInterfaceConfigurationInfo get_InterfaceInfo(Int32 index) {
      // Index is not checked against NumberOfInterfaces; anything from 0 to 31 returns a slot, and
      // anything outside throws IndexOutOfRangeException. On a default-constructed struct the
      // array is null and this throws.
      return this.m_interfaceInfo[index];
    }

    /// <summary>
    /// Gets numbered pipe's information.
    /// </summary>
    /// <param name="index">The pipe number. Index should be in the range between zero and <see cref="NumberOfPipes">NumberOfPipes</see>-1.</param>
    /// <returns>Pipe information structure.</returns>
    [System.Runtime.CompilerServices.IndexerName("PipeInfo")]
    public UsbIOPipeConfigurationInfo this[Int32 index] {
      // Same rules as get_InterfaceInfo, bounded by the fixed 32-entry array rather than
      // NumberOfPipes; exposed to other languages as PipeInfo.
      get { return this.m_pipeInfo[index]; }
    }

    #endregion
  }


}
