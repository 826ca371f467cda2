namespace Meltazo.IO.Usb {
  using System;
  using System.Runtime.InteropServices;

  /// <summary>
  /// The descriptor request parameters.
  /// </summary>
  [StructLayout(LayoutKind.Sequential)]
  public struct UsbIODescriptorRequest {

    /// <summary>
    /// Specifies descriptor recipient
    /// </summary>
    /// <remarks>Refer to <see cref="Recipient">Recipient</see></remarks>
    private UsbIORequestRecipient m_recipient;

    /// <summary>
    /// Specifies descriptor type
    /// </summary>
    /// <remarks>Refer to <see cref="DescriptorType">DescriptorType</see></remarks>
    private Byte m_descriptorType;

    /// <summary>
    /// Specifies descriptor index
    /// </summary>
    /// <remarks>Refer to <see cref="DescriptorIndex">DescriptorIndex</see></remarks>
    private Byte m_descriptorIndex;

    /// <summary>
    /// Specifies Language Id (used when retrieving strings).
    /// </summary>
    /// <remarks>Refer to <see cref="LanguageId">LanguageId</see></remarks>
    private UInt16 m_languageId;

    #region Properties

    /// <summary>
    /// Gets or sets the descriptor recipient.
    /// </summary>
    public UsbIORequestRecipient Recipient {
      // Field order and widths must stay fixed because this struct is passed to the driver
      // sequentially.
      get { return this.m_recipient; }
      set { this.m_recipient = value; }
    }


    /// <summary>
    /// Gets or sets the descriptor type.
    /// </summary>
    public Byte DescriptorType {
      // A raw byte rather than UsbIODescriptorType, so any type value can be requested, including
      // ones the enum does not name.
      get { return this.m_descriptorType; }
      set { this.m_descriptorType = value; }
    }


    /// <summary>
    /// Gets or sets the descriptor index.
    /// </summary>
    public Byte DescriptorIndex {
      // Selects among descriptors of the same type, such as which string or configuration.
      get { return this.m_descriptorIndex; }
      set { this.m_descriptorIndex = value; }
    }


    /// <summary>
    /// Gets or sets the descriptor LanguageId (used when retrieving strings).
    /// </summary>
    public UInt16 LanguageId {
      // Only used for string descriptors; for other types the value is passed along as set.
      get { return this.m_languageId; }
      set { this.m_languageId = value; }
    }

    #endregion

  }


}
