// Stand-in for the software-update web service: serves releases.xml over SOAP on 127.0.0.1.
// Usage: UpdateServer.exe [port (8733)] [releases file (releases.xml beside the program)]
using System;
using System.IO;
using System.Threading;

namespace UpdateServer
{
    public static class Program
    {
        public static void Main(string[] args)
        {
            var port = args.Length > 0 ? int.Parse(args[0]) : 8733;
            var file = args.Length > 1 ? args[1] : Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "releases.xml");
            var server = new SoapServer(Releases.Load(file));
            server.Start(port);
            Console.WriteLine("UpdateServer listening on http://127.0.0.1:" + port + "/");
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
