using System;

using Meltazo.Calibration.XLLaserSystem.Properties;

namespace Meltazo.Calibration.XLLaserSystem.Laser
{
  #region XLPacketDecoder
  /// <summary>
  /// Decodes a packet of XL-80 data.
  /// </summary>
  /// <remarks>
  /// The physical XL-80 data stream is encoded. An XL data packet is composed of three areas:
  /// a packet header, a packet body and a packet footer
  /// </remarks>
  internal class XLPacketDecoder : IXLPacketDecoder
  {
    #region Public Constructors

    /// <summary>
    /// Create a packet decoder for the specified kind of packet
    /// </summary>
    public XLPacketDecoder(IXLPacketDecoder body)
    {
      // Store our parts
      m_body = body;
      // The header, footer and body all share this single frame object. Each decoder fills in its
      // own fields on it.
      m_frame = body.CurrentFrame as XLStandardFrame;

      // Initialise our parts
      m_header = new XLPacketHeaderDecoder(m_frame);
      m_footer = new XLPacketFooterDecoder(m_frame);
    }

    #endregion Public Constructors

    #region Public Methods / Public Virtual

    /// <summary>
    /// Reset the decoder.
    /// </summary>
    public void Reset()
    {
      // Reset our parts
      m_header.Reset();
      // The body and footer are reset together with the shell, so the first packet afterwards is
      // again exempt from the sequence checks.
      m_body.Reset();
      m_footer.Reset();

      // Not initialized
      m_initialised = false;
    }

    /// <summary>
    /// Decodes a packet of data from a byte array
    /// </summary>
    /// <param name="buffer">Buffer to be decoded from</param>
    /// <param name="offset">Offset</param>
    /// <returns>Offset to the next packet.</returns>
    public int Decode(byte[] buffer, int offset)
    {
      if (buffer == null)
      {
        throw new ArgumentNullException("buffer");
      }
      else if ((offset + this.PacketSize) > buffer.Length)
      {
        throw new ArgumentException(Resources.Argument_InvalidOffLen, "offset");
      }

      // Store reset state
      bool resetInProgress = m_frame.ResetInProgress;

      // Decode all of our parts
      offset = m_header.Decode(buffer, offset);
      offset = m_body.Decode(buffer, offset);
      offset = m_footer.Decode(buffer, offset);

      // Check for reset completion
      m_frame.ResetComplete = resetInProgress && !m_frame.ResetInProgress;

      // Compute compound decode errors
      m_decodeErrors = m_header.DecodeErrors | m_footer.DecodeErrors | m_body.DecodeErrors;

      // No sequence errors during reset
      if (!m_initialised || m_frame.ResetInProgress)
      {
        // A tag gap is expected on the first packet and during a laser reset, so it is not
        // reported then. Sync and tag-matching errors still are, and so are count errors after
        // the first packet.
        m_decodeErrors &= ~XLDecodeErrors.TagSequenceError;
      }

      // Check stream configuration
      bool slowSampleRate = ((m_frame.LaserStatus & XLLaserStatus.SlowSampleRate) != 0);
      if (slowSampleRate != m_body.SlowSampleRate)
      {
        m_decodeErrors |= XLDecodeErrors.StreamConfigurationError;
      }

      // The filter option is held in status bits 5 and 6.
      XLFilterOption filterOption = (XLFilterOption)(((int)m_frame.LaserStatus >> 5) & 3);
      if (filterOption != m_body.FilterOption)
      {
        m_decodeErrors |= XLDecodeErrors.StreamConfigurationError;
      }

      // The stream kind is held in status bits 0 and 1.
      XLStreamKind streamKind = (XLStreamKind)((int)m_frame.LaserStatus & 3);
      if (streamKind != m_body.StreamKind)
      {
        m_decodeErrors |= XLDecodeErrors.StreamConfigurationError;
      }

      // Now initialized
      m_initialised = true;

      return offset;
    }

    /// <summary>
    /// Loads the next XL-80 frame
    /// </summary>
    /// <returns>True if another frame was loaded, false otherwise.</returns>
    public bool LoadNextFrame()
    {
      // Try and load another
      if (!m_body.LoadNextFrame())
      {
        return false;
      }

      // Update the timestamp
      m_frame.Timestamp += 1;

      return true;
    }

    #endregion Public Methods / Public Virtual

    #region Public Properties

    /// <summary>
    /// Gets the total size in bytes of a packet of data.
    /// </summary>
    public int PacketSize
    {
      // For the standard body this is 6 + 50 + 8 = 64 bytes per packet.
      get { return m_header.PacketSize + m_body.PacketSize + m_footer.PacketSize; }
    }

    /// <summary>
    /// Gets the count reported in this packet
    /// </summary>
    public int CountsPerPacket
    {
      get { return m_body.CountsPerPacket; }
    }

    /// <summary>
    /// Returns any decode errors associated with the last packet.
    /// </summary>
    public XLDecodeErrors DecodeErrors
    {
      get { return m_decodeErrors; }
    }

    /// <summary>
    /// Gets the current XL-80 frame
    /// </summary>
    public IXLStandardFrame CurrentFrame
    {
      get { return m_frame; }
    }

    /// <summary>
    /// Gets the count sample rate in Hertz
    /// </summary>
    public double CountSampleRate
    {
      get { return m_body.CountSampleRate; }
    }

    /// <summary>
    /// Gets the stream kind
    /// </summary>
    /// <remarks>
    /// This property exists to allow consistency checking of the
    /// laser status and the decoder type.
    /// </remarks>
    public XLStreamKind StreamKind
    {
      get { return m_body.StreamKind; }
    }

    /// <summary>
    /// Gets the filter option
    /// </summary>
    /// <remarks>
    /// This property exists to allow consistency checking of the
    /// laser status and the decoder type.
    /// </remarks>
    public XLFilterOption FilterOption
    {
      get { return m_body.FilterOption; }
    }

    /// <summary>
    /// Gets value indicating if the slow sample rate option is selected or not.
    /// </summary>
    /// <remarks>
    /// This property exists to allow consistency checking of the
    /// laser status and the decoder type.
    /// </remarks>
    public bool SlowSampleRate
    {
      get { return m_body.SlowSampleRate; }
    }

    #endregion Public Properties

    #region Private Fields

    XLStandardFrame m_frame;          // Current frame
    XLPacketHeaderDecoder m_header;   // Packet header decoder
    IXLPacketDecoder m_body;          // Packet body decoder
    XLPacketFooterDecoder m_footer;   // Packet footer decoder
    XLDecodeErrors m_decodeErrors;    // Current decode errors
    bool m_initialised;               // True if the decoder has ever been initialized
    #endregion

  }
  #endregion XLPacketDecoder

  #region XLPacketHeaderDecoder
  /// <summary>
  /// Decodes the shared portion of a XL data packet header
  /// </summary>
  internal class XLPacketHeaderDecoder
  {
    #region Public Constructors

    /// <summary>
    /// Create a packet header decoder.
    /// </summary>
    public XLPacketHeaderDecoder(XLStandardFrame frame)
    {
      m_frame = frame;
    }

    #endregion Public Constructors

    #region Public Methods

    /// <summary>
    /// Reset the decoder to its initial state.
    /// </summary>
    public void Reset()
    {
    }

    /// <summary>
    /// Decodes a packet of data from a byte array
    /// </summary>
    /// <param name="buffer">Buffer to be decoded from</param>
    /// <param name="offset">Offset</param>
    /// <returns>Offset to the next entry.</returns>
    public int Decode(byte[] buffer, int offset)
    {
      // Get the first 6 bytes in little endian
      long v = BitConverter.ToInt64(buffer, offset);

      // Extract the qualifier
      m_frame.LatchedQualifier = ((v & FirmwareQualifierMask) != 0);

      // Extract the counter value by clearing the qualifier and shifting left by 17 bits.
      long c = (v & NormalizationOffsetMask) << 17;

      // Shift back to sign extend the 47-bit count
      c >>= 17;
      // Replaces the accumulated count with the absolute count latched by the instrument. The body
      // then checks it against the sum of its incrementals.
      m_frame.FullCount = c;

      return offset + this.PacketSize;
    }
    #endregion Public Methods

    #region Public Properties

    /// <summary>
    /// Get the packet size.
    /// </summary>
    public int PacketSize
    {
      get { return packetSize; }
    }

    /// <summary>
    /// No decode errors associated with the header.
    /// </summary>
    public XLDecodeErrors DecodeErrors
    {
      get { return XLDecodeErrors.None; }
    }
    #endregion Public Properties

    #region Private Readonly Static Fields
    readonly int packetSize = 6;                          // In bytes

    /// <summary>
    /// 47 one-bits, covering bits 0 to 46.
    /// </summary>
    const long NormalizationOffsetMask = 0x00007FFFFFFFFFFF;// Used to extract the 47-bit count
    const long FirmwareQualifierMask = 0x0000800000000000;  // Used to qualify the 47-bit count (fringe skips)
    #endregion Private Readonly Static Fields

    #region Private Fields
    XLStandardFrame m_frame;        // Current frame
    #endregion

  }
  #endregion XLPacketHeaderDecoder

  #region XLPacketFooterDecoder
  /// <summary>
  /// Decodes the footer of an XL data packet.
  /// </summary>
  internal class XLPacketFooterDecoder
  {
    #region Public Constructors

    /// <summary>
    /// Create a packet footer decoder.
    /// </summary>
    public XLPacketFooterDecoder(XLStandardFrame frame)
    {
      m_frame = frame;
    }

    #endregion Public Constructors

    #region Public Methods

    /// <summary>
    /// Reset the decoder to its initial state.
    /// </summary>
    public void Reset()
    {
      m_initialised = false;
    }

    /// <summary>
    /// Decodes a packet of data from a byte array
    /// </summary>
    /// <param name="buffer">Buffer to be decoded from</param>
    /// <param name="offset">Offset</param>
    /// <returns>Offset to the next entry.</returns>
    public int Decode(byte[] buffer, int offset)
    {
      // Update laser status
      m_frame.LaserStatus = (XLLaserStatus)BitConverter.ToUInt32(buffer, offset);

      // Update signal strength (scale the raw byte value)
      int signalStrength = buffer[offset + 4];
      // Maps the raw byte 0..255 onto 0..Scaler (141). Example: raw 128 gives 128 * 141 / 255 =
      // 70, using integer division.
      signalStrength = (signalStrength * Scaler) / 255;
      m_frame.SignalStrength = signalStrength;

      // Store last tag and let the next lookup, perform arithemetic on the value
      byte previous = this.m_tag;

      // One's complement of the tag is stored for error checking
      byte checkTag = buffer[offset + 6];

      // Decode the tag byte
      this.m_tag = buffer[offset + 5];

      // Store previous value rather than perform array lookup again
      byte previousSync = this.m_syncByte;

      // One's complement of the sync is stored for error checking
      this.m_syncByte = buffer[offset + 7];

      // Check for errors
      m_decodeErrors = XLDecodeErrors.None;

      // One's complement stored for tag value provides error detection
      if ((this.m_tag ^ 0xFF) != checkTag)
      {
        m_decodeErrors |= XLDecodeErrors.TagMatchingError;
      }

      // Tag value should increment by 1
      if (m_initialised)
      {
        // Incrementing a byte wraps, so a tag of 255 followed by 0 is a valid sequence.
        if (this.m_tag != ++previous)
        {
          m_decodeErrors |= XLDecodeErrors.TagSequenceError;
        }
      }

      // One's complement stored for sync value provides error detection
      if (m_initialised && (this.m_syncByte ^ 0xFF) != previousSync)
      {
        m_decodeErrors |= XLDecodeErrors.SyncError;
      }

      // Now initialized
      m_initialised = true;

      return offset + this.PacketSize;
    }
    #endregion Public Methods

    #region Public Properties

    /// <summary>
    /// Gets the total size in bytes of a packet of data.
    /// </summary>
    public int PacketSize
    {
      get { return packetSize; }
    }

    /// <summary>
    /// Gets any decode errors associated with this packet.
    /// </summary>
    public XLDecodeErrors DecodeErrors
    {
      get { return this.m_decodeErrors; }
    }

    #endregion Public Properties

    #region Private Readonly Static Fields
    /// <summary>
    /// 100 * sqrt(2) truncated to 141. This is the full-scale value for the signal strength.
    /// </summary>
    readonly static int Scaler = (int)(100.0 * Math.Sqrt((double)2));
    readonly int packetSize = 8;            // In bytes
    #endregion Private Readonly Static Fields

    #region Private Fields
    byte m_tag;                             // Tag, sequential
    byte m_syncByte;                        // Sync, inverse of previous sync

    XLDecodeErrors m_decodeErrors;          // Current decode errors
    bool m_initialised;                     // True if initialised

    XLStandardFrame m_frame;                // Current frame
    #endregion

  }
  // XLPacketFooterDecoder
  #endregion

  #region XL30PacketBodyDecoder
  /// <summary>
  /// Decodes a set of data using XL-30 data packet format.
  /// </summary>
  internal class XL30PacketBodyDecoder : IXLPacketDecoder
  {
    #region IKinematicsDataFilter Members

    /// <summary>
    /// Reset the decoder
    /// </summary>
    public void Reset()
    {
    }

    /// <summary>
    /// Decodes a packet of data from a byte array
    /// </summary>
    /// <param name="buffer">Buffer to be decoded from</param>
    /// <param name="offset">Offset</param>
    /// <returns>Offset to the next packet.</returns>
    public int Decode(byte[] buffer, int offset)
    {
      // Each Decode makes exactly one frame available to LoadNextFrame.
      m_numberOfFrames = NumberOfFrames;

      return offset + this.PacketSize;
    }

    #endregion IKinematicsDataFilter Members

    #region Public Properties

    /// <summary>
    /// Gets the total size in bytes of a packet of data.
    /// </summary>
    public int PacketSize
    {
      get { return packetSize; }
    }

    /// <summary>
    /// Gets the count in this packet
    /// </summary>
    public int CountsPerPacket
    {
      get { return NumberOfFrames; }
    }

    /// <summary>
    /// Gets any decode errors associated with this packet.
    /// </summary>
    public XLDecodeErrors DecodeErrors
    {
      get { return XLDecodeErrors.None; }
    }


    #endregion Public Properties

    #region Public Methods

    /// <summary>
    /// Loads another frame
    /// </summary>
    public bool LoadNextFrame()
    {
      if (m_numberOfFrames <= 0)
      {
        return false;
      }

      // Clear the lower 8 bits
      m_frame.FullCount &= ~0xFF;

      // Count it
      m_numberOfFrames--;

      return true;
    }

    /// <summary>
    /// Gets the current XL-80 frame
    /// </summary>
    public IXLStandardFrame CurrentFrame
    {
      get { return m_frame; }
    }

    /// <summary>
    /// Gets the count sample rate in Hertz
    /// </summary>
    public double CountSampleRate
    {
      get { return SampleRate; }
    }

    /// <summary>
    /// Gets the stream kind
    /// </summary>
    public XLStreamKind StreamKind
    {
      get { return m_streamKind; }
    }

    /// <summary>
    /// Gets the filter option
    /// </summary>
    public XLFilterOption FilterOption
    {
      get { return m_filterOption; }
    }

    /// <summary>
    /// Gets value indicating if the slow sample rate option is selected or not.
    /// </summary>
    public bool SlowSampleRate
    {
      get { return m_slowSampleRate; }
    }
    #endregion Public Methods

    #region Public Constructors

    /// <summary>
    /// Create a Kinematics Data Packet Decoder instance.
    /// </summary>
    public XL30PacketBodyDecoder()
    {
      this.m_frame = new XLStandardFrame();
      this.m_frame.CountSampleRate = SampleRate;
    }

    #endregion Public Constructors

    #region Private Constants
    const int NumberOfFrames = 1;       // Number of frames extracted from this body
    const double SampleRate = 5000;     // The count sample rate (Hz)
    #endregion Private Constants

    #region Private Readonly Fields
    readonly int packetSize = 50;       // In bytes
    #endregion Private Readonly Fields

    #region Private Fields
    XLStandardFrame m_frame;            // Current frame decoded from packet
    int m_numberOfFrames;               // Number of frames
    bool m_slowSampleRate;              // True if the slow sample rate option is selected.
    XLStreamKind m_streamKind = XLStreamKind.Production;
    XLFilterOption m_filterOption = XLFilterOption.CornerFrequency3kHz;
    #endregion Private Fields

  }
  // class XL30PacketBodyDecoder
  #endregion XL30PacketBodyDecoder

  #region XLStandardPacketBodyDecoder
  /// <summary>
  /// Decodes a set of data using XL-80 standard data packet format.
  /// </summary>
  internal class XLStandardPacketBodyDecoder : IXLPacketDecoder
  {
    #region IKinematicsDataFilter Members

    /// <summary>
    /// Reset the decoder
    /// </summary>
    public void Reset()
    {
      m_lastCountValid = false;
    }

    /// <summary>
    /// Decodes a packet of data from a byte array
    /// </summary>
    /// <param name="buffer">Buffer to be decoded from</param>
    /// <param name="offset">Offset</param>
    /// <returns>Offset to the next entry.</returns>
    public int Decode(byte[] buffer, int offset)
    {
      // No decode errors yet
      m_decodeErrors = XLDecodeErrors.None;

      // Continue with count discontinuity checking
      if (m_lastCountValid && m_lastCount != m_frame.FullCount)
      {
        m_decodeErrors |= XLDecodeErrors.CountError;
      }

      // Decode the incrementals 
      for (int i = 0; i < NumberOfFrames; i++)
      {
        // 10 incrementals of 5 bytes each fill the 50-byte body exactly.
        offset = m_incrementals[i].Decode(buffer, offset);
      }

      // Reset the index
      m_frameIndex = 0;

      return offset;
    }

    #endregion IKinematicsDataFilter Members

    #region Public Properties

    /// <summary>
    /// Gets the total size in bytes of a packet of data.
    /// </summary>
    public int PacketSize
    {
      get { return packetSize; }
    }

    /// <summary>
    /// Gets the number of counts per packet
    /// </summary>
    public int CountsPerPacket
    {
      get { return NumberOfFrames; }
    }

    /// <summary>
    /// Gets any decode errors associated with this packet.
    /// </summary>
    public XLDecodeErrors DecodeErrors
    {
      get { return m_decodeErrors; }
    }

    #endregion Public Properties

    #region Public Methods

    /// <summary>
    /// Loads another frame
    /// </summary>
    public bool LoadNextFrame()
    {
      if (this.m_frameIndex >= NumberOfFrames)
      {
        return false;
      }

      // Update the frame
      m_incrementals[this.m_frameIndex].UpdateFrame(m_frame);

      // Store for next latch
      this.m_lastCount = m_frame.FullCount;
      this.m_lastCountValid = true;

      // Count it
      this.m_frameIndex++;

      return true;
    }

    /// <summary>
    /// Gets the current XL-80 frame
    /// </summary>
    public IXLStandardFrame CurrentFrame
    {
      get { return m_frame; }
    }

    /// <summary>
    /// Gets the count sample rate in Hertz
    /// </summary>
    public double CountSampleRate
    {
      get { return SampleRate; }
    }

    /// <summary>
    /// Gets the stream kind
    /// </summary>
    public XLStreamKind StreamKind
    {
      get { return m_streamKind; }
    }

    /// <summary>
    /// Gets the filter option
    /// </summary>
    public XLFilterOption FilterOption
    {
      get { return m_filterOption; }
    }

    /// <summary>
    /// Gets value indicating if the slow sample rate option is selected or not.
    /// </summary>
    public bool SlowSampleRate
    {
      get { return m_slowSampleRate; }
    }

    #endregion Public Methods

    #region Public Constructors

    /// <summary>
    /// Create a Kinematics Data Packet Decoder instance.
    /// </summary>
    public XLStandardPacketBodyDecoder()
    {
      this.m_frame = new XLStandardFrame();
      this.m_frame.CountSampleRate = SampleRate;

      // Entries are value types, so the array holds default structs that Decode then fills in
      // place through the index.
      m_incrementals = new IncrementalPacket[NumberOfFrames];
    }

    #endregion Public Constructors

    #region Private Structures

    /// <summary>
    /// Contains a decoded incremental count(s)
    /// </summary>
    struct IncrementalPacket
    {
      #region Public Methods

      /// <summary>
      /// Decodes the incremental count portion of a packet.
      /// </summary>
      /// <param name="buffer"> Buffer of bytes </param>
      /// <param name="offset"> Offset in bytes </param>
      public int Decode(byte[] buffer, int offset)
      {
        // Stored in little endian
        ushort v = BitConverter.ToUInt16(buffer, offset);

        // Decode the toggle and the trigger value.
        // Value comes across as a packed 16-bit integer
        // which consists of a boolean toggle, two trigger kind bits and 13 bits of trigger time (little endian)
        this.m_latchedQualifier = ((v & 32768) != 0);
        // Bit 15 is the qualifier, bits 13 and 14 are the trigger kind, and bits 0 to 12 are the
        // time (0..8191).
        this.m_triggerKind = (XLTriggerKind)((v & 24576) >> 13);
        this.m_triggerTime = v & 8191;

        // Decode the 3 byte signed incremental
        this.m_incrementalCount = BitConverter.ToInt32(buffer, offset + 2);
        this.m_incrementalCount <<= 8;
        this.m_incrementalCount >>= 8;

        // 2 bytes of flags plus 3 bytes of count.
        return offset + 5;
      }

      /// <summary>
      /// Updates the counter frame from the incremental.
      /// </summary>
      /// <param name="frame">Frame to be updated</param>
      public void UpdateFrame(XLStandardFrame frame)
      {
        // Update values
        frame.FullCount += this.IncrementalCount;
        frame.LatchedQualifier = this.LatchedQualifier;
        frame.TriggerKind = this.TriggerKind;
        frame.TriggerTime = this.TriggerTime;
      }

      #endregion Public Methods

      #region Public Properties

      /// <summary>
      /// Gets the incremental count
      /// </summary>
      public int IncrementalCount
      {
        get { return m_incrementalCount; }
      }

      /// <summary>
      /// Gets whether or not this count was latched.
      /// </summary>
      public bool LatchedQualifier
      {
        get { return m_latchedQualifier; }
      }

      /// <summary>
      /// Returns the kind of trigger that caused this latch.
      /// </summary>
      public XLTriggerKind TriggerKind
      {
        get { return m_triggerKind; }
      }

      /// <summary>
      /// Gets the trigger time.
      /// </summary>
      public double TriggerTime
      {
        get
        {
          if (this.TriggerKind == XLTriggerKind.None)
          {
            return 0.0;
          }
          else
          {
            // Maps the raw time onto a fraction below 1.0. Raw 0 gives 1 - 1/1200 ≈ 0.99917, and
            // raw 1199 gives 0. Raw values above 1199 give negative results.
            double value = 1.0 - (((double)this.m_triggerTime + 1) / (double)MaxTriggerTime);
            return value;
          }
        }
      }

      #endregion Public Properties

      #region Private Fields
      bool m_latchedQualifier;                // Firmware qualifier is set
      int m_incrementalCount;                 // Incremental count
      XLTriggerKind m_triggerKind;                  // Kind of trigger (if any)
      int m_triggerTime;                      // Trigger time (count)


      const double MaxTriggerTime = 1200.0;   // The time from beginning to the end (counts)
      #endregion Private Fields
    }
    #endregion Private Structures

    #region Private Constants
    const int NumberOfFrames = 10;      // Number of frames extracted from this body
    const double SampleRate = 50000;    // The count sample rate (Hz)
    #endregion Private Constants

    #region Private Readonly Fields
    readonly int packetSize = 50;       // In bytes
    #endregion Private Readonly Fields

    #region Private Fields
    XLStandardFrame m_frame;            // Current frame decoded from packet
    IncrementalPacket[] m_incrementals; // Array of incrementals

    long m_lastCount;                   // Last full count decoded
    bool m_lastCountValid;              // True once a full count has been stored
    int m_frameIndex;                   // Next frame to be returned

    XLDecodeErrors m_decodeErrors;      // Current errors
    bool m_slowSampleRate;              // True if the slow sample rate option is selected.
    XLStreamKind m_streamKind = XLStreamKind.Standard;
    XLFilterOption m_filterOption = XLFilterOption.CornerFrequency25kHz;
    #endregion Private Fields

  }
  // class XLStandardPacketBodyDecoder
  #endregion XLStandardPacketBodyDecoder

  #region XLStandardFrame
  /// <summary>
  /// Standard XL-80 Frame
  /// </summary>
  internal class XLStandardFrame : IXLStandardFrame
  {
    #region Private Fields

    /// <summary>
    /// One fringe equals 4096 counts. Example: a full count of 8192 gives 2.0.
    /// </summary>
    const double FringeCountFactor = 1.0 / (double)(1 << 12);
    #endregion Private Fields

    
    #region IXLSystemKinematicsData Members

    /// <summary>
    /// Gets or sets the timestamp of this frame.
    /// </summary>
    public int Timestamp
    {
      get { return this.m_timestamp; }
      set { this.m_timestamp = value; }
    }

    /// <summary>
    /// Gets or sets the XS-80 count value.
    /// </summary>
    public long FullCount
    {
      get { return this.m_fullCount; }
      set { this.m_fullCount = value; }
    }

    /// <summary>
    /// Gets the fractional count (including any fibre breaks)
    /// </summary>
    /// <remarks>
    /// The value is computed on-the-fly. This avoids FP rounding erros in the main value leading
    /// to drift. Note also that fringe skips that occur while the laser is in the 
    /// reset process will result in NaN values as well.
    /// </remarks>
    public double NormalizedCount
    {
      get
      {
        // A fringe skip or a laser reset makes the absolute count unreliable, so NaN is returned
        // instead of a value.
        if (this.ResetInProgress || this.LatchedQualifier)   // Skips ocurred
        {
          return double.NaN;
        }
        else
        {
          return (double)m_fullCount * FringeCountFactor;
        }
      }
    }

    /// <summary>
    /// Gets a value indicating if this frame is qualified.
    /// </summary>
    public bool LatchedQualifier
    {
      get { return this.m_latchedQualifier; }
      set { this.m_latchedQualifier = value; }
    }

    /// <summary>
    /// Gets a value indicating the laser status word.
    /// </summary>
    public XLLaserStatus LaserStatus
    {
      get { return m_laserStatus; }
      set { m_laserStatus = value; }
    }

    /// <summary>
    /// Gets the signal strength as a percentage.
    /// </summary>
    public int SignalStrength
    {
      get { return m_signalStrength; }
      set { m_signalStrength = value; }
    }

    /// <summary>
    /// Gets a value indicating if the reset procedure is currently in progress or not
    /// </summary>
    public bool ResetInProgress
    {
      get { return (this.LaserStatus & XLLaserStatus.ResetInProgress) != 0; }
    }

    /// <summary>
    /// Gets or sets a value indicating if the reset procedure just completed or not
    /// </summary>
    public bool ResetComplete
    {
      get { return this.m_resetComplete; }
      set { m_resetComplete = value; }
    }

    /// <summary>
    /// Gets the count sample rate in Hertz
    /// </summary>
    public double CountSampleRate
    {
      get { return m_countSampleRate; }
      set { m_countSampleRate = value; }
    }

    /// <summary>
    /// Gets the kind of trigger if any
    /// </summary>
    public XLTriggerKind TriggerKind
    {
      get { return m_triggerKind; }
      set { m_triggerKind = value; }
    }

    /// <summary>
    /// Gets the trigger time
    /// </summary>
    public double TriggerTime
    {
      get { return m_triggerTime; }
      set { m_triggerTime = value; }
    }

    #endregion IXLSystemKinematicsData Members

    #region Private Instance Fields
    int m_timestamp;          // Frame timestamp

    long m_fullCount;                   // XS-80 full-count (47-bit counter)
    bool m_latchedQualifier;            // Qualifier (Fringe Skip)
    XLLaserStatus m_laserStatus;              // Laser status
    int m_signalStrength;               // Signal strength (Percentage of full scale)
    double m_countSampleRate;           // The count frequency in Hertz.
    bool m_resetComplete;               // Reset completed
    XLTriggerKind m_triggerKind;              // Kind of trigger if any
    double m_triggerTime;               // Value in range 0.0 to 1.0 where 1.0 is the count in which the latch occurred.
    #endregion

  }
  #endregion XLStandardFrame

  #region XLPacketDecoderFactory
  /// <summary>
  /// Factory that provides strongly-typed packet decoders
  /// </summary>
  public static class XLPacketDecoderFactory
  {
    #region Methods

    /// <summary>
    /// Returns strongly typed XL-80 packet decoder instance
    /// </summary>
    public static IXLPacketDecoder CreateXLStandardDecoder()
    {
      // Each call builds a new body and therefore a new frame, so decoders never share state.
      return new XLPacketDecoder(new XLStandardPacketBodyDecoder());
    }

    /// <summary>
    /// Returns strongly typed XL-30 packet decoder instance
    /// </summary>
    public static IXLPacketDecoder CreateXL30Decoder()
    {
      return new XLPacketDecoder(new XL30PacketBodyDecoder());
    }

    #endregion Methods
  }
  #endregion XLPacketDecoderFactory
}
