using System;
using System.IO;
using System.Net;
using System.Net.Sockets;
using System.Diagnostics;

namespace Vallerix.Diagnostics
{
  /// <summary>
  /// Provides a UDP protocol plus XML format based logger.
  /// It inherits from TraceListener but uses UdpClient to send traces.
  /// </summary>
  public class TraceListenerUdpXml : TraceListener
  {
    private UdpClient notifier;
    private IPEndPoint groupEP;
    /// <summary>
    /// Each event is rendered as XML by this inner listener into mStream; the bytes are then sent
    /// and the stream rewound.
    /// </summary>
    private XmlWriterTraceListener xmlWriter;
    private MemoryStream mStream;
    /// <summary>
    /// Set on the first send, after TraceOutputOptions has had a chance to be set, e.g. from
    /// configuration.
    /// </summary>
    private bool initDone;

    #region Construction

    /// <summary>
    /// Initializes a new instance of the TraceListenerUdpXml class to
    /// logger listening on 127.0.0.1:11000
    /// </summary>
    public TraceListenerUdpXml()
      : base()
    {
      groupEP = new IPEndPoint(IPAddress.Parse("127.0.0.1"), 11000);
      notifier = new UdpClient();
      mStream = new MemoryStream();
      // "tracerUdpHelper" is only the inner listener's name.
      xmlWriter = new XmlWriterTraceListener(mStream, "tracerUdpHelper");
    }

    /// <summary>
    /// Initializes a new instance of the TraceListenerUdpXml based on host:port
    /// </summary>
    public TraceListenerUdpXml(string hostPort)
      : base()
    {
      // Same format as TraceListenerUdp: "address:port". A missing port becomes 0, and a host name
      // throws FormatException.
      string[] parts = hostPort.Split(':');
      string[] result = new string[2];
      Array.Copy(parts, result, Math.Min(parts.Length, 2));
      string host = result[0];
      int port = Convert.ToInt32(result[1]);
      groupEP = new IPEndPoint(IPAddress.Parse(host), port);
      notifier = new UdpClient();
      mStream = new MemoryStream();
      xmlWriter = new XmlWriterTraceListener(mStream, "tracerUdpHelper");
    }

    #endregion

    #region Overriden functions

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
      Send(eventCache, source, eventType, id, data);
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
      foreach (object current_data in data)
      {
        Send(eventCache, source, eventType, id, current_data);
      }
    }

    /// <summary>
    /// Writes tracing information.
    /// </summary>
    /// <param name="eventCache">Trace event data.</param>
    /// <param name="source">Source (name) being traced.</param>
    /// <param name="eventType">One of the TraceEventType values.</param>
    /// <param name="id">A numeric event identifier.</param>
    public override void TraceEvent(TraceEventCache eventCache, string source, TraceEventType eventType, int id)
    {
      // A null message reaches the inner listener as is.
      Send(eventCache, source, eventType, id, (string)null);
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
      Send(eventCache, source, eventType, id, message);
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
      // The message is formatted here, so a format string that does not match args throws before
      // anything is sent.
      Send(eventCache, source, eventType, id, args != null ? string.Format(format, args) : format);
    }

    /// <summary>
    /// Writes a corelation correlation transfer to an activity with a related activity.
    /// </summary>
    /// <param name="eventCache"></param>
    /// <param name="source">The source</param>
    /// <param name="id">A numeric identifier for the event.</param>
    /// <param name="message">A message to log.</param>
    /// <param name="relatedActivityId">A System.Guid structure identifying a related activity.</param>
    public override void TraceTransfer(System.Diagnostics.TraceEventCache eventCache, string source, int id, string message, System.Guid relatedActivityId)
    {
      // Unlike the plain UDP listener, this keeps relatedActivityId in the XML.
      Send(eventCache, source, id, message, relatedActivityId);
    }


    /// <summary>
    /// Writes the value of the object's ToString method to the listener using the provided event cache and no category.
    /// </summary>
    /// <param name="message"></param>
    public override void Write(string message)
    {
      Write(message, (string)null);
    }

    /// <summary>
    /// Writes the value of the object's ToString method to the listener using the provided event cache and no category.
    /// </summary>
    /// <param name="data"></param>
    public override void Write(object data)
    {
      Write(data, (string)null);
    }

    /// <summary>
    /// Writes the value of the object's ToString method to the listener using the provided event cache, category.
    /// </summary>
    /// <param name="data"></param>
    /// <param name="category"></param>
    public override void Write(object data, string category)
    {
      TraceData(new System.Diagnostics.TraceEventCache(), category, System.Diagnostics.TraceEventType.Verbose, 0, data);
    }

    /// <summary>
    /// Writes the value of the object's ToString method to the listener using the provided event cache, category.
    /// </summary>
    /// <param name="message"></param>
    /// <param name="category"></param>
    public override void Write(string message, string category)
    {
      TraceEvent(new System.Diagnostics.TraceEventCache(), category, System.Diagnostics.TraceEventType.Verbose, 0, message);
    }

    /// <summary>
    /// Writes the value of the object's ToString method to the listener using the provided event cache, and no category.
    /// </summary>
    /// <param name="message"></param>
    public override void WriteLine(string message)
    {
      WriteLine(message, (string)null);
    }

    /// <summary>
    /// Writes the value of the object's ToString method to the listener using the provided event cache, followed indent level and indent size, and no category.
    /// </summary>
    /// <param name="data"></param>
    public override void WriteLine(object data)
    {
      WriteLine(data, (string)null);
    }

    /// <summary>
    /// Writes the value of the object's ToString method to the listener using the provided event cache, followed indent level, indent size, and category.
    /// </summary>
    /// <param name="data"></param>
    /// <param name="category"></param>
    public override void WriteLine(object data, string category)
    {
      if (data != null)
      {
        if (data is byte[])
        {
          byte[] message = (byte[])data;
          int index = message.Length;
          byte[] result = new byte[message.Length + 2];
          message.CopyTo(result, 0);
          result[index] = 13; //carriage return
          result[index + 1] = 10; //line feed
          System.Diagnostics.TraceEventCache eventCache = new System.Diagnostics.TraceEventCache();
          // The CR LF bytes are part of the data and come out in hex: {0x41} is sent as "[41 0D
          // 0A]".
          TraceData(eventCache, category, System.Diagnostics.TraceEventType.Verbose, 0, result);
        }
        else if (data is byte)
        {
          byte[] message = new byte[1];
          message[0] = (byte)data;
          byte[] result = new byte[3];
          message.CopyTo(result, 0);
          result[1] = 13; //carriage return
          result[2] = 10; //line feed
          System.Diagnostics.TraceEventCache eventCache = new System.Diagnostics.TraceEventCache();
          TraceData(eventCache, category, System.Diagnostics.TraceEventType.Verbose, 0, result);
        }
        else
        {
          WriteLine(data.ToString(), category);
        }
      }
    }


    /// <summary>
    /// Writes the value of the object's ToString method to the listener using the provided event cache, followed by a line terminator, and no category.
    /// </summary>
    /// <param name="message"></param>
    /// <param name="category"></param>
    public override void WriteLine(string message, string category)
    {
      System.Diagnostics.TraceEventCache eventCache = new System.Diagnostics.TraceEventCache();
      // The "\n" ends up inside the XML message text.
      TraceEvent(eventCache, category, System.Diagnostics.TraceEventType.Verbose, 0, message + "\n");
    }

    #endregion

    #region Private methods

    private void Init()
    {
      //update UI TraceOutputOptions
      xmlWriter.TraceOutputOptions = TraceOutputOptions;
      // Options are copied only once; changing TraceOutputOptions after the first event has no
      // effect on the XML.
      initDone = true;
    }

    private void Send(TraceEventCache eventCache, string source, TraceEventType eventType, int id, string message)
    {
      if (!initDone)
      {
        Init();
      }
      xmlWriter.TraceEvent(eventCache, source, eventType, id, message);
      // Flush moves the buffered XML into mStream. Without it, SendTraceData would read a short or
      // empty event.
      xmlWriter.Writer.Flush();
      SendTraceData();
    }

    private void Send(TraceEventCache eventCache, string source, TraceEventType eventType, int id, object data)
    {
      if (!initDone)
      {
        Init();
      }
      if (data == null)
      {
        xmlWriter.TraceEvent(eventCache, source, eventType, id);
      }
      else
      {
        if (data is string)
        {
          string text = (string)data;
          xmlWriter.TraceEvent(eventCache, source, eventType, id, text);
        }
        else if (data is byte[])
        {
          // Byte arrays are rendered as space-separated hex, e.g. {0x0A, 0xFF} gives "[0A FF]".
          string text = "[" + ByteToStringHex((byte[])data) + "]";
          xmlWriter.TraceEvent(eventCache, source, eventType, id, text);
        }
        else if (data is byte)
        {
          byte[] _data = new byte[1];
          _data[0] = (byte)data;
          string text = "[" + ByteToStringHex(_data) + "]";
          xmlWriter.TraceEvent(eventCache, source, eventType, id, text);
        }
        else
        {
          // Rendering of other objects is left to XmlWriterTraceListener.
          xmlWriter.TraceData(eventCache, source, eventType, id, data);
        }
      }
      xmlWriter.Writer.Flush();
      SendTraceData();
    }

    private void Send(TraceEventCache eventCache, string source, int id, string message, Guid relatedActivityId)
    {
      if (!initDone)
      {
        Init();
      }

      xmlWriter.TraceTransfer(eventCache, source, id, message, relatedActivityId);
      xmlWriter.Writer.Flush();
      SendTraceData();
    }

    private string ByteToStringHex(byte[] data)
    {
      string text = "";
      foreach (byte _byte in data)
      {
        if (text != "")
          text = text + " ";
        text = text + _byte.ToString("X2");
      }
      return text;
    }

    private void SendTraceData()
    {
      byte[] result;
      // Position marks the end of this event because the stream is rewound after each send. Length
      // is never reduced, so any bytes past count are leftovers from longer earlier events and
      // must not be read.
      int count = (int)mStream.Position;

      mStream.Position = 0;

      result = new byte[count + 2];

      mStream.Read(result, 0, count);
      // The datagram is the XML followed by CR LF, e.g. 600 bytes of XML give a 602-byte datagram.
      result[count] = 13;
      result[count + 1] = 10;

      // Rewinds so the next event overwrites from the start.
      mStream.Position = 0;

      // Over 1400 bytes, the buffer is cut into plain 1400-byte pieces with no separator. A cut
      // may fall inside an XML tag, so the receiver must join the pieces. Example: 3000 bytes go
      // out as 1400, 1400 and 200. Exactly 1400 bytes goes as one datagram.
      if (result.Length > 1400)
      {
        byte[] buffer;
        int size = 1400;
        int index = 0;
        do
        {
          buffer = new byte[size];
          Array.Copy(result, index, buffer, 0, size);
          notifier.Send(buffer, buffer.Length, groupEP);
          index = index + 1400;
          size = result.Length - index;
          if (size > 1400)
            size = 1400;
        } while (size > 0);
        return;
      }
      notifier.Send(result, result.Length, groupEP);
    }

    #endregion

    /// <summary>
    /// Flushes the output buffer, and then closes the System.Diagnostics.TraceListener
    /// so that it no longer receives tracing or debugging output.
    /// </summary>
    public override void Close()
    {
      base.Close();
    }

    /// <summary>
    /// Cleans up resources
    /// </summary>
    ~TraceListenerUdpXml()
    {
      if (notifier != null)
        notifier.Close();
    }
  }
}
