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
      using (var receiver = new UdpClient(new IPEndPoint(IPAddress.Loopback, 0)))
      {
        int port = ((IPEndPoint)receiver.Client.LocalEndPoint).Port;
        receiver.Client.ReceiveTimeout = 5000;
        var listener = new TraceListenerUdp("127.0.0.1:" + port);
        listener.WriteLine("hello trace");
        IPEndPoint from = null;
        string text = Encoding.ASCII.GetString(receiver.Receive(ref from));
        Assert.Contains("hello trace", text);
      }
    }
  }
}
