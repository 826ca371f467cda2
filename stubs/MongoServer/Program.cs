// Stand-in for a MongoDB server: starts the in-memory wire-protocol server on 127.0.0.1.
// Usage: MongoServer.exe [port (27016)] [data folder (optional; documents are kept there between runs)]
using System;
using System.Threading;

namespace MongoServer
{
    public static class Program
    {
        public static void Main(string[] args)
        {
            var port = args.Length > 0 ? int.Parse(args[0]) : 27016;
            var server = new WireServer(new Store(args.Length > 1 ? args[1] : null));
            server.Start(port);
            Console.WriteLine("MongoServer listening on 127.0.0.1:" + server.Port);
            Thread.Sleep(Timeout.Infinite);
        }
    }
}
