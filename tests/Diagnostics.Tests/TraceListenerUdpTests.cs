/*
 * Sends trace output to a loopback UDP socket on an OS-chosen port and asserts the text arrives,
 * first through WriteLine and then through a TraceSource given a null argument array.
 */
using System.Diagnostics;
using System.Net;
using System.Net.Sockets;
using System.Text;
using Vallerix.Diagnostics;
using Xunit;

namespace Diagnostics.Tests
{
  public class TraceListenerUdpTests
  {
    [Fact]
    public void WriteLineReachesTheUdpListener()
    {
      // Binding to port 0 lets the OS pick a free port, which is then read back for the listener's
      // address.
      using (var receiver = new UdpClient(new IPEndPoint(IPAddress.Loopback, 0)))
      {
        int port = ((IPEndPoint)receiver.Client.LocalEndPoint).Port;
        // With a 5 s timeout, a missing datagram makes Receive throw a SocketException instead of
        // blocking forever.
        receiver.Client.ReceiveTimeout = 5000;
        var listener = new TraceListenerUdp("127.0.0.1:" + port);
        listener.WriteLine("hello trace");
        IPEndPoint from = null;
        string text = Encoding.ASCII.GetString(receiver.Receive(ref from));
        Assert.Contains("hello trace", text);
      }
    }

    [Fact]
    public void FormatWithoutArgumentsReachesBothListeners()
    {
      // as .NET's TraceInformation does: a format with a null argument array
      using (var receiver = new UdpClient(new IPEndPoint(IPAddress.Loopback, 0)))
      {
        string hostPort = "127.0.0.1:" + ((IPEndPoint)receiver.Client.LocalEndPoint).Port;
        receiver.Client.ReceiveTimeout = 5000;
        // Both listener types send to the same socket in turn; each Receive expects the datagram
        // from the listener that was just added.
        foreach (TraceListener listener in new TraceListener[] { new TraceListenerUdp(hostPort), new TraceListenerUdpXml(hostPort) })
        {
          var source = new TraceSource("Diagnostics.Tests", SourceLevels.All);
          // Clearing first leaves only the listener under test on the source, so the received
          // datagram comes from it.
          source.Listeners.Clear();
          source.Listeners.Add(listener);
          source.TraceEvent(TraceEventType.Information, 0, "server started", null);
          IPEndPoint from = null;
          Assert.Contains("server started", Encoding.ASCII.GetString(receiver.Receive(ref from)));
        }
      }
    }
  }
}
