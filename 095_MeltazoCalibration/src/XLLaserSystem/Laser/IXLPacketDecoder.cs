using System;

namespace Meltazo.Calibration.XLLaserSystem.Laser
{
    /// <summary>
    /// Specifies the type of decode error.
    /// </summary>
    [Flags]
    public enum XLDecodeErrors
    {
        /// <summary>
        /// No error.
        /// </summary>
        None = 0x0000,
        /// <summary>
        /// The decode tag did not match expected value.
        /// </summary>
        TagMatchingError = 0x0001,
        /// <summary>
        /// The tags were not sequential.
        /// </summary>
        TagSequenceError = 0x0002,
        /// <summary>
        /// The data did not synchronize.
        /// </summary>
        SyncError = 0x0004,
        /// <summary>
        /// A count error occurred.
        /// </summary>
        CountError = 0x0008,
        /// <summary>
        /// An invalid head data was received.
        /// </summary>
        StreamConfigurationError = 0x0010
    }

    /// <summary>
    /// Provides an interface for classes that decode a XL packet and makes available the latest counts.
    /// </summary>
    public interface IXLPacketDecoder
    {
        /// <summary>
        /// Resets the decoder.
        /// </summary>
        void Reset();
        /// <summary>
        /// Decodes the buffer.
        /// </summary>
        int Decode(byte[] buffer, int offset);
        /// <summary>
        /// Gets the size of the packet in bytes.
        /// </summary>
        int PacketSize { get; }
        /// <summary>
        /// Gets the number of counts processed by the read-data operation.
        /// </summary>
        int CountsPerPacket { get; }
        /// <summary>
        /// Load the next frame.
        /// </summary>
        bool LoadNextFrame();
        /// <summary>
        /// Gets the current frame.
        /// </summary>
        IXLStandardFrame CurrentFrame { get; }
        /// <summary>
        /// Gets the status of the decoding.
        /// </summary>
        XLDecodeErrors DecodeErrors { get; }
        /// <summary>
        /// Gets the count sample rate.
        /// </summary>
        double CountSampleRate { get; }
        /// <summary>
        /// Gets the stream kind.
        /// </summary>
        XLStreamKind StreamKind { get; }
        /// <summary>
        /// Gets the filter option.
        /// </summary>
        XLFilterOption FilterOption { get; }
        /// <summary>
        /// Gets whether the sample rate is slow.
        /// </summary>
        bool SlowSampleRate { get; }
    }

    /// <summary>
    /// Provides an interface to use the standard data frame.
    /// </summary>
    public interface IXLStandardFrame
    {
        /// <summary>
        /// Gets the frame timestamp.
        /// </summary>
        int Timestamp { get; }
        /// <summary>
        /// Gets the 40-bit long counter value.  
        /// </summary>
        long FullCount { get; }
        /// <summary>
        /// Gets the normalized 32-bit signed count value.
        /// </summary>
        double NormalizedCount { get; }
        /// <summary>
        /// Gets the latch state of the count.
        /// </summary>
        bool LatchedQualifier { get; }
        /// <summary>
        /// Gets the laser status.
        /// </summary>
        XLLaserStatus LaserStatus { get; }
        /// <summary>
        /// Gets the return signal value as an analog voltage.
        /// </summary>
        int SignalStrength { get; }
        /// <summary>
        /// Gets the state of reset execution of the XL-80.
        /// </summary>
        bool ResetInProgress { get; }
        /// <summary>
        /// Gets whether the count is reset correctly.
        /// </summary>
        bool ResetComplete { get; }
        /// <summary>
        /// Gets the sample rate of the count.
        /// </summary>
        double CountSampleRate { get; }
        /// <summary>
        /// Gets the trigger kind.
        /// </summary>
        XLTriggerKind TriggerKind { get; }
        /// <summary>
        /// Gets the time of the captured count.
        /// </summary>
        double TriggerTime { get; }
    }
}
