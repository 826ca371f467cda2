namespace Meltazo.IO.Usb {
  using System;
  using System.Runtime.InteropServices;

  /// <summary>
  /// The structure defines a class or a vendor request
  /// </summary>
  [StructLayout(LayoutKind.Sequential)]
  public struct UsbIOClassOrVendorRequest {

    /// <summary>
    /// Direction and initial state
    /// </summary>
    /// <remarks>Refer to <see cref="Flags">Flags</see></remarks>
    private UInt32 m_flags;

    /// <summary>
    /// Request type
    /// </summary>
    /// <remarks>Refer to <see cref="Type">Type</see></remarks>
    private UsbIORequestType m_type;

    /// <summary>
    /// Request recipient
    /// </summary>
    /// <remarks>Refer to <see cref="Recipient">Recipient</see></remarks>
    private UsbIORequestRecipient m_recipient;

    /// <summary>
    /// Reserved bits in the requestType
    /// </summary>
    /// <remarks>Refer to <see cref="RequestTypeReservedBits">RequestTypeReservedBits</see></remarks>
    private Byte m_requestTypeReservedBits;

    /// <summary>
    /// Device request to perform
    /// </summary>
    /// <remarks>Refer to <see cref="Request">Request</see></remarks>
    private Byte m_request;

    /// <summary>
    /// Provides compatibility with existing class or vendor requests
    /// </summary>
    /// <remarks>Refer to <see cref="Value">Value</see></remarks>
    private UInt16 m_value;

    /// <summary>
    /// Provides compatibility with existing class or vendor requests
    /// </summary>
    /// <remarks>Refer to <see cref="Index">Index</see></remarks>
    private UInt16 m_index;

    #region Properties

    /// <summary>
    /// Gets or sets the Direction and initial state.
    /// </summary>
    public UInt32 Flags {
      // Raw 32-bit flags with no validation; callers must supply values the driver understands.
      get { return this.m_flags; }
      set { this.m_flags = value; }
    }


    /// <summary>
    /// Gets or sets the request type.
    /// </summary>
    public UsbIORequestType Type {
      get { return this.m_type; }
      set { this.m_type = value; }
    }


    /// <summary>
    /// Gets or sets the request recipient.
    /// </summary>
    public UsbIORequestRecipient Recipient {
      get { return this.m_recipient; }
      set { this.m_recipient = value; }
    }


    /// <summary>
    /// Gets or sets the reserved bits in the requestType.
    /// </summary>
    public Byte RequestTypeReservedBits {
      // Passed to the driver as set; nothing here masks or checks these bits.
      get { return this.m_requestTypeReservedBits; }
      set { this.m_requestTypeReservedBits = value; }
    }


    /// <summary>
    /// Gets or sets the 
    /// device request to perform.
    /// </summary>
    public Byte Request {
      // The request code is specific to the class or vendor; no value is checked here.
      get { return this.m_request; }
      set { this.m_request = value; }
    }


    /// <summary>
    /// Gets or sets the 
    /// provides compatibility with existing class or vendor requests.
    /// </summary>
    public UInt16 Value {
      // Value and Index are passed through unchanged as the two 16-bit request fields.
      get { return this.m_value; }
      set { this.m_value = value; }
    }


    /// <summary>
    /// Gets or sets the 
    /// provides compatibility with existing class or vendor requests.
    /// </summary>
    public UInt16 Index {
      get { return this.m_index; }
      set { this.m_index = value; }
    }

    #endregion

  }


}
