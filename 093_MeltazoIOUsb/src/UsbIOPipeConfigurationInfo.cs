namespace Meltazo.IO.Usb {
  using System;
  using System.Runtime.InteropServices;

  /// <summary>
  /// Contains information about a pipe in a configuration.
  /// </summary>
  [StructLayout(LayoutKind.Sequential)]
  public struct UsbIOPipeConfigurationInfo {


    /// <summary>
    /// Refer to <see cref="PipeType">PipeType</see>
    /// </summary>
    private Byte pipeType;
    /// <summary>
    /// Refer to <see cref="MaximumTransferSize">MaximumTransferSize</see>
    /// </summary>
    private UInt32 maximumTransferSize;
    /// <summary>
    /// Refer to <see cref="MaximumPacketSize">MaximumPacketSize</see>
    /// </summary>
    private UInt16 maximumPacketSize;
    /// <summary>
    /// Refer to <see cref="EndpointAddress">EndpointAddress</see>
    /// </summary>
    private Byte endpointAddress;
    /// <summary>
    /// Refer to <see cref="Interval">Interval</see>
    /// </summary>
    private Byte interval;
    /// <summary>
    /// Refer to <see cref="InterfaceNumber">InterfaceNumber</see>
    /// </summary>
    private Byte interfaceNumber;
    /// <summary>
    /// Reserved
    /// </summary>
    private Byte reserved1;
    /// <summary>
    /// Reserved
    /// </summary>
    private Byte reserved2;
    /// <summary>
    /// Reserved
    /// </summary>
    private Byte reserved3;

    #region Properties

    /// <summary>
    /// Gets a value indicating the pipe type
    /// </summary>
    public UsbIOPipeType PipeType {
      // The stored byte is cast without a check, so an unknown type yields an unnamed enum value.
      get { return (UsbIOPipeType)this.pipeType; }
    }


    /// <summary>
    /// Gets a value indicating the maximum data transfer size allowed
    /// through the pipe
    /// </summary>
    public UInt32 MaximumTransferSize {
      // With sequential layout and default packing, padding follows pipeType so this 32-bit field
      // is aligned; the reserved bytes keep the record size fixed.
      get { return this.maximumTransferSize; }
    }


    /// <summary>
    /// Gets a value indicating the maximum packet size of the pipe
    /// </summary>
    public UInt16 MaximumPacketSize {
      get { return this.maximumPacketSize; }
    }


    /// <summary>
    /// Gets a value indicating the endpoint address
    /// </summary>
    public Byte EndpointAddress {
      // Raw address byte as reported, including any direction bit; it is not split here.
      get { return this.endpointAddress; }
    }


    /// <summary>
    /// Gets a value indicating the polling interval for interrupt and
    /// isochronous endpoints
    /// </summary>
    public Byte Interval {
      // Meaningful only for interrupt and isochronous pipes.
      get { return this.interval; }
    }


    /// <summary>
    /// Gets a value indicating the associated interface index
    /// </summary>
    public Byte InterfaceNumber {
      // Links the pipe to an entry in the interface array of the same configuration.
      get { return this.interfaceNumber; }
    }

    #endregion

  }


}
