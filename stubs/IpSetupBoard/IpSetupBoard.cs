// Stand-in for a controller board on the network, for the IP setup (081): answers the scan of the
// socket library stand-in (VallerixCmmSocket.c) on 127.0.0.1 with its MAC, netmask, IP address and
// port, and stores new ones sent for its MAC.
// Start: mono IpSetupBoard.exe [udpPort=7060] [mac] [netmask] [ip] [port]
using System;
using System.Net;
using System.Net.Sockets;
using System.Text;

static class IpSetupBoard
{
    static void Main(string[] args)
    {
        int udp = args.Length > 0 ? int.Parse(args[0]) : 7060;
        string[] rec = { args.Length > 1 ? args[1] : "00:00:00:00:00:01", args.Length > 2 ? args[2] : "255.0.0.0",
                         args.Length > 3 ? args[3] : "127.0.0.1", args.Length > 4 ? args[4] : "1025" };
        using (UdpClient u = new UdpClient(new IPEndPoint(IPAddress.Loopback, udp)))
        {
            Console.WriteLine("board " + string.Join(" ", rec) + " on udp " + udp);
            while (true)
            {
                IPEndPoint from = new IPEndPoint(IPAddress.Any, 0);
                string[] msg = Encoding.ASCII.GetString(u.Receive(ref from)).Split('\t');
                string reply = null;
                if (msg[0] == "SCAN") reply = string.Join("\t", rec) + "\n";
                else if (msg[0] == "SET" && msg.Length == 5 && msg[1] == rec[0])
                {
                    Array.Copy(msg, 2, rec, 1, 3);
                    reply = "OK";
                    Console.WriteLine("stored " + string.Join(" ", rec));
                }
                if (reply != null) u.Send(Encoding.ASCII.GetBytes(reply), reply.Length, from);
            }
        }
    }
}
