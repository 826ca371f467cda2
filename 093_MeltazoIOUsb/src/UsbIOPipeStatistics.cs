namespace Meltazo.IO.Usb {
  using System;
  using System.Runtime.InteropServices;

  /// <summary>
  /// Device data transfer statistics. This structure is obtained via the
  /// <see cref="UsbIOPipe.Statistics">UsbIOPipe.Statistics</see>.
  /// </summary>
  [StructLayout(LayoutKind.Sequential)]
  public struct UsbIOPipeStatistics {

    /// <summary>
    /// The averaging interval that was used to obtain the current data rate,
    /// in milliseconds.
    /// </summary>
    private UInt32 m_actualAveragingInterval;

    /// <summary>
    /// Average data rate in bytes per second. This number is averaged over
    /// the interval defined by the <tt>ActualAveragingInterval</tt> member.
    /// </summary>
    private UInt32 m_averageRate;

    /// <summary>
    /// Low part of the number of bytes transferred via the given pipe during
    /// self object's lifetime (or since last reset).
    /// </summary>
    private UInt32 m_bytesTransferred_L;

    /// <summary>
    /// High part of the number of bytes transferred via the given pipe.
    /// </summary>
    private UInt32 m_bytesTransferred_H;

    /// <summary>
    /// Number of successfully completed I/O requests via the given pipe.
    /// </summary>
    private UInt32 m_requestsSucceeded;

    /// <summary>
    /// Number of I/O requests that completed with errors via the given pipe.
    /// </summary>
    private UInt32 m_requestsFailed;

    /// <summary>
    /// Reserved - do not use.
    /// </summary>
    private UInt32 m_reserved1;

    /// <summary>
    /// Reserved - do not use.
    /// </summary>
    private UInt32 m_reserved2;

    #region Properties

    /// <summary>
    /// Gets a value indicating the averaging interval that was used to
    /// obtain the current data rate. The value is in milliseconds.
    /// </summary>
    public UInt32 ActualAveragingInterval {
      // Marshalled from the driver in field order, so the private fields must keep their order and
      // width; the two reserved words keep the size matching.
      get { return this.m_actualAveragingInterval; }
    }


    /// <summary>
    /// Gets a value indicating the average data rate in bytes per second.
    /// The number is averaged over the interval defined by the
    /// UsbIOPipeStatistics.ActualAveragingInterval member.
    /// </summary>
    public UInt32 AverageRate {
      // Only meaningful together with ActualAveragingInterval, which tells how long the sample
      // window was.
      get { return this.m_averageRate; }
    }


    /// <summary>
    /// Gets a value indicating the number of bytes transferred via the
    /// given pipe during self object's lifetime (or since last reset).
    /// </summary>
    public UInt64 BytesTransferred {
      get {
        // The 64-bit count arrives as two 32-bit halves; the high half is widened before the shift
        // so its bits are not lost. High 1 and low 5 give 4294967301.
        UInt64 result = ((UInt64)this.m_bytesTransferred_H << 32) + this.m_bytesTransferred_L;
        return result;
      }
    }

    /// <summary>
    /// Gets a value indicating the number of successfully completed I/O
    /// requests via the given pipe.
    /// </summary>
    public UInt32 RequestsSucceeded {
      // Succeeded and failed counts are separate 32-bit values and each wraps on its own after
      // 4294967295 requests.
      get { return this.m_requestsSucceeded; }
    }


    /// <summary>
    /// Gets a value indicating the number of I/O requests that completed
    /// with errors via the given pipe.
    /// </summary>
    public UInt32 RequestsFailed {
      get { return this.m_requestsFailed; }
    }

    #endregion

  }


}
