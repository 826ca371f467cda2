using System;
using System.Net;
using System.Net.Sockets;
using System.Diagnostics;

namespace Vallerix.Diagnostics
{
  /// <summary>
  /// Provides a UDP protocol based logger.
  /// </summary>
  public class TraceListenerUdp : TraceListener
  {
    private UdpClient notifier;
    private IPEndPoint groupEP;

    #region Construction

    /// <summary>
    /// Initializes a new instance of the TraceListenerUdp class to
    /// logger listening on 127.0.0.1:11000
    /// </summary>
    public TraceListenerUdp()
      : base()
    {
      // The default endpoint is the loopback address, port 11000.
      groupEP = new IPEndPoint(IPAddress.Parse("127.0.0.1"), 11000);
      notifier = new UdpClient();
    }

    /// <summary>
    /// Initializes a new instance of the TraceListenerUdp based on host:port
    /// </summary>
    public TraceListenerUdp(string hostPort)
      : base()
    {
      string[] parts = hostPort.Split(':');
      string[] result = new string[2];
      // The fixed two-slot copy leaves a missing port as null, which Convert.ToInt32 turns into 0
      // instead of throwing.
      Array.Copy(parts, result, Math.Min(parts.Length, 2));
      string host = result[0];
      int port = Convert.ToInt32(result[1]);
      // IPAddress.Parse accepts only a numeric address; a host name throws FormatException.
      groupEP = new IPEndPoint(IPAddress.Parse(host), port);
      notifier = new UdpClient();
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
      // Only the payload goes on the wire. Source, event type, id and eventCache are dropped.
      Send(data);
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
        Send(current_data);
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
      Send(message);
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
      Send(args != null ? string.Format(format, args) : format);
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
      // relatedActivityId is not sent; the receiver sees only the message text.
      Send(message);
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
      // Write is routed to the trace methods as Verbose with id 0, with the category in place of
      // the source, which this listener then ignores. Nothing is appended to the text.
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
      // Null data writes nothing.
      if (data != null)
      {
        if (data is byte[])
        {
          byte[] message = (byte[])data;
          // Example: a 3-byte array becomes 5 bytes ending in CR LF. SendTraceData later adds one
          // more CR.
          int index = message.Length;
          byte[] result = new byte[message.Length + 2];
          message.CopyTo(result, 0);
          result[index] = 13; //carriage return
          result[index + 1] = 10; //line feed
          System.Diagnostics.TraceEventCache eventCache = new System.Diagnostics.TraceEventCache();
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
          // Other objects take the string path, which ends the line with "\n" instead of CR LF.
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
      // The datagram ends in "\n" followed by the CR added in SendTraceData.
      TraceEvent(eventCache, category, System.Diagnostics.TraceEventType.Verbose, 0, message + "\n");
    }

    #endregion

    #region Private methods
    private void Send(string message)
    {
      // Characters outside ASCII become '?'. A null message sends nothing.
      if (message == null)
        return;
      byte[] data = System.Text.Encoding.ASCII.GetBytes(message);
      SendTraceData(data);
    }

    private void Send(object data)
    {
      // Null data sends nothing.
      if (data != null)
      {
        if (data is string)
        {
          Send((string)data);
        }
        else if (data is byte[])
        {
          SendTraceData((byte[])data);
        }
        else if (data is byte)
        {
          byte[] result = new byte[1];
          result[0] = (byte)data;
          SendTraceData(result);
        }
        else
        {
          Send(data.ToString());
        }
      }
    }

    private void SendTraceData(byte[] data)
    {
      // Payloads over 1399 bytes are sent in 1399-byte pieces, each followed by CR, so no datagram
      // exceeds 1400 bytes. Example: 3000 bytes go out as datagrams of 1400, 1400 and 203 bytes.
      // The trailing-zero rule below is not applied here. An empty payload sends no datagram.
      if (data.Length > 1399)
      {
        byte[] result;
        int size = 1399;
        int index = 0;
        do
        {
          result = new byte[size + 1];
          Array.Copy(data, index, result, 0, size);
          result[size] = 13;
          notifier.Send(result, result.Length, groupEP);
          index = index + 1399;
          size = data.Length - index;
          if (size > 1399)
            size = 1399;
        } while (size > 0);
        return;
      }
      else if (data.Length > 0)
      {
        byte[] result;
        //force nulls at the end of message to be trasnformed in CR
        if (data[data.Length - 1] == 0)
        {
          // Example: {0x41, 0x00} is sent as {0x41, 0x0D}, at the same length, so a single
          // terminating zero is never sent.
          result = new byte[data.Length];
          Array.Copy(data, 0, result, 0, data.Length);
          result[data.Length - 1] = 13; //CR
          notifier.Send(result, result.Length, groupEP);
        }
        else
        {
          result = new byte[data.Length + 1];
          Array.Copy(data, 0, result, 0, data.Length);
          result[data.Length] = 13; //CR
          notifier.Send(result, result.Length, groupEP);
        }
      }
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
    ~TraceListenerUdp()
    {
      // The socket is closed only here, not in Close.
      if (notifier != null)
        notifier.Close();
    }
  }
}
