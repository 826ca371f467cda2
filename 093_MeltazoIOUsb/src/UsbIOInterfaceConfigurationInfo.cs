namespace Meltazo.IO.Usb {
  using System;
  using System.Runtime.InteropServices;

  /// <summary>
  /// Contains information about configuration's interface.
  /// </summary>
  [StructLayout(LayoutKind.Sequential)]
  public struct UsbIOInterfaceConfigurationInfo {

    /// <summary>
    /// Refer to <see cref="InterfaceNumber">InterfaceNumber</see>
    /// </summary>
    private Byte m_interfaceNumber;

    /// <summary>
    /// Refer to <see cref="AlternateSetting">AlternateSetting</see>
    /// </summary>
    private Byte m_alternateSetting;

    /// <summary>
    /// Refer to <see cref="Class">Class</see>
    /// </summary>
    private Byte m_class;

    /// <summary>
    /// Refer to <see cref="Subclass">Subclass</see>
    /// </summary>
    private Byte m_subClass;

    /// <summary>
    /// Refer to <see cref="Protocol">Protocol</see>
    /// </summary>
    private Byte m_protocol;

    /// <summary>
    /// Refer to <see cref="NumberOfPipes">NumberOfPipes</see>
    /// </summary>
    private Byte m_numberOfPipes;

    /// <summary>
    /// Reserved for future use
    /// </summary>
    private Byte m_reserved1;
    /// <summary>
    /// Reserved for future use
    /// </summary>
    private Byte m_reserved2;

    #region Properties

    /// <summary>
    /// Gets a value indicating an interface number.
    /// </summary>
    public Byte InterfaceNumber {
      // Fields are single bytes in driver order; the two reserved bytes pad the record to eight
      // bytes, and each array element in UsbIOConfigurationInfo depends on that size.
      get { return this.m_interfaceNumber; }
    }


    /// <summary>
    /// Gets a value indicating an interface's AlternateSetting number.
    /// </summary>
    public Byte AlternateSetting {
      // Together with InterfaceNumber this identifies which alternate setting the pipes below
      // belong to.
      get { return this.m_alternateSetting; }
    }


    /// <summary>
    /// Gets a value indicating an interface's class code as defined
    /// by the USB specification.
    /// </summary>
    public Byte Class {
      get { return this.m_class; }
    }


    /// <summary>
    /// Gets a value indicating an interface's subclass code as
    /// defined by the USB specification.
    /// </summary>
    public Byte Subclass {
      get { return this.m_subClass; }
    }


    /// <summary>
    /// Gets a value indicating an interface's protocol code as
    /// defined by the USB specification.
    /// </summary>
    public Byte Protocol {
      get { return this.m_protocol; }
    }


    /// <summary>
    /// Gets a value indicating an interface's endpoint count
    /// (excluding endpoint zero).
    /// </summary>
    public Byte NumberOfPipes {
      // Endpoint zero is not counted, so an interface using only the default pipe reports zero.
      get { return this.m_numberOfPipes; }
    }

    #endregion

  }


}
