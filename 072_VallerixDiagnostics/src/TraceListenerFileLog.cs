using Microsoft.VisualBasic.Logging;
using System.Diagnostics;

namespace Vallerix.Diagnostics
{
  /// <summary>
  /// File Log listener that overrides the .NET framework implementation to report binary data as ASCII text.
  /// </summary>
  internal class TraceListenerFileLog : FileLogTraceListener
  {
    #region Construction

    /// <summary>
    /// Initializes a new instance of the TraceListenerFileLog class.
    /// </summary>
    /// <remarks>
    /// Name is not set
    /// </remarks>
    public TraceListenerFileLog()
      : base()
    {
      //set log file location
      Location = LogFileLocation.ExecutableDirectory;
      // With Append false, an existing log file is overwritten instead of added to.
      Append = false;
    }

    /// <summary>
    /// Initializes a new instance of the TraceListenerFileLog class.
    /// </summary>
    /// <param name="name">Listener name.</param>
    public TraceListenerFileLog(string name)
      : base()
    {
      Name = name;
      //set log file location
      Location = LogFileLocation.ExecutableDirectory;
      Append = false;
    }

    #endregion

    #region Public members

    /// <summary>
    /// Writes tracing information.
    /// </summary>
    /// <param name="eventCache">Trace event data.</param>
    /// <param name="source">Source (name) being traced.</param>
    /// <param name="eventType">One of the TraceEventType values.</param>
    /// <param name="id">A numeric event identifier.</param>
    /// <param name="data">The trace data to emit.</param>
    public override void TraceData(TraceEventCache eventCache, string source, TraceEventType eventType, int id, object data)
    {
      // The data is converted to text first; otherwise the base listener would write a byte array
      // as its type name.
      base.TraceData(eventCache, source, eventType, id, GetString(data));
    }

    /// <summary>
    /// Writes tracing information.
    /// </summary>
    /// <param name="eventCache">Trace event data.</param>
    /// <param name="source">Source (name) being traced.</param>
    /// <param name="eventType">One of the TraceEventType values.</param>
    /// <param name="id">A numeric event identifier.</param>
    /// <param name="data">An array of objects to emit as data.</param>
    public override void TraceData(TraceEventCache eventCache, string source, TraceEventType eventType, int id, params object[] data)
    {
      // Each element becomes a separate log entry with the same id and type. An empty array writes
      // nothing.
      foreach (object current_data in data)
      {
        base.TraceData(eventCache, source, eventType, id, GetString(current_data));
      }
    }

    /// <summary>
    /// Writes tracing information.
    /// </summary>
    /// <param name="eventCache">Trace event data.</param>
    /// <param name="source">Source (name) being traced.</param>
    /// <param name="eventType">One of the TraceEventType values.</param>
    /// <param name="id">A numeric event identifier.</param>
    /// <param name="message">A trace message.</param>
    public override void TraceEvent(TraceEventCache eventCache, string source, TraceEventType eventType, int id, string message)
    {
      base.TraceEvent(eventCache, source, eventType, id, message);
    }

    /// <summary>
    /// Writes tracing information.
    /// </summary>
    /// <param name="eventCache">Trace event data.</param>
    /// <param name="source">Source (name) being traced.</param>
    /// <param name="eventType">One of the TraceEventType values.</param>
    /// <param name="id">A numeric event identifier.</param>
    /// <param name="format">A format placeholder.</param>
    /// <param name="args">Arguments to the format placeholder.</param>
    public override void TraceEvent(TraceEventCache eventCache, string source, TraceEventType eventType, int id, string format, params object[] args)
    {
      base.TraceEvent(eventCache, source, eventType, id, format, args);
    }

    #endregion

    #region Private Methods

    private string GetString(object data)
    {
      if (data != null)
      {
        if ((data is string))
        {
          return (string)data;
        }
        else if ((data is byte[]))
        {
          // ASCII decoding maps bytes above 127 to '?'. A zero byte stays in the text as a NUL
          // character.
          return System.Text.Encoding.ASCII.GetString((byte[])data);
        }
        else if ((data is byte))
        {
          // A single byte is treated as a one-byte array, e.g. 65 gives "A".
          byte[] result = new byte[1];
          result[0] = (byte)data;
          return System.Text.Encoding.ASCII.GetString(result);
        }

        return data.ToString();

      }
      else
      {
        // null is passed on to the base listener unchanged.
        return null;
      }
    }

    #endregion
  }
}
