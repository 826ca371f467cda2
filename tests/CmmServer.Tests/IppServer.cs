/*
 * Runs a server on a private copy of a shipped context folder and talks to it over TCP. With no
 * folder given, the constructor copies the context's files into a fresh temporary folder. It then
 * picks a free loopback port and rewrites the server port in tcp.xml and the controller port in
 * config.xml before constructing the server on that folder. IppClient writes one command line at a
 * time and collects the reply lines that carry the command's tag. Dispose on IppServer calls
 * i_Server_Stop.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Linq;
using System.Net;
using System.Net.Sockets;
using System.Text;
using System.Threading;
using Vallerix.Cmm.Server;

// A server instance on a copy of a shipped context folder (context: OffLine controller;
// context-ethernet: the controller stand-in on controllerPort), on a free port.
sealed class IppServer : IDisposable
{
    /// <summary>
    /// Either a fresh temporary copy or the caller's folder; a caller's folder is used as it is,
    /// and its XML files are not rewritten.
    /// </summary>
    public readonly string Dir;
    /// <summary>
    /// Set only on the copying path; when a folder is passed in, it keeps its default of 0.
    /// </summary>
    public readonly int Port;
    public readonly COMServer Srv;

    public IppServer(string dir = null, string context = "context", int controllerPort = 1027)
    {
        if (dir == null)
        {
            // The "N" format gives 32 hex digits with no hyphens, so each instance gets a folder
            // of its own.
            Dir = Path.Combine(Path.GetTempPath(), "cmmctx" + Guid.NewGuid().ToString("N"));
            Directory.CreateDirectory(Dir);
            string ctx = Path.Combine(Root(), "053_VallerixCmmServer", context);
            // Only top-level files are copied; subfolders of the context are left behind.
            foreach (string f in Directory.GetFiles(ctx))
                File.Copy(f, Path.Combine(Dir, Path.GetFileName(f)));
            // Binding port 0 lets the OS choose a free port, and stopping the listener releases it
            // so the server can bind it.
            var l = new TcpListener(IPAddress.Loopback, 0);
            l.Start();
            Port = ((IPEndPoint)l.LocalEndpoint).Port;
            l.Stop();
            string tcp = Path.Combine(Dir, "tcp.xml");
            // Every occurrence of that literal element is replaced; a file without it is written
            // back unchanged.
            File.WriteAllText(tcp, File.ReadAllText(tcp).Replace("<int>1294</int>", "<int>" + Port + "</int>"));
            string config = Path.Combine(Dir, "config.xml");
            File.WriteAllText(config, File.ReadAllText(config).Replace("<int>1027</int>", "<int>" + controllerPort + "</int>"));
        }
        else
        {
            Dir = dir;
        }
        Srv = new COMServer(false, Dir);
    }

    /// <summary>
    /// Walks up from the test's base directory until a folder containing the shipped server folder
    /// is found.
    /// </summary>
    static string Root()
    {
        string d = AppDomain.CurrentDomain.BaseDirectory;
        while (!Directory.Exists(Path.Combine(d, "053_VallerixCmmServer")))
            d = Path.GetDirectoryName(d.TrimEnd(Path.DirectorySeparatorChar));
        return d;
    }

    public IppClient Connect()
    {
        return new IppClient(Port);
    }

    public void Dispose()
    {
        Srv.i_Server_Stop();
    }
}

sealed class IppClient : IDisposable
{
    readonly TcpClient c;
    readonly NetworkStream s;
    string pending = "";

    public IppClient(int port)
    {
        c = new TcpClient("127.0.0.1", port);
        s = c.GetStream();
        // The 500 ms timeout makes Read throw IOException regularly, so Send's loop can check its
        // deadline.
        s.ReadTimeout = 500;
    }

    /// <summary>Sends one command line and returns the response lines up to its "%".</summary>
    public List<string> Send(string line)
    {
        // The first five characters are the tag; a line shorter than five throws
        // ArgumentOutOfRangeException.
        string tag = line.Substring(0, 5);
        byte[] b = Encoding.ASCII.GetBytes(line + "\r\n");
        s.Write(b, 0, b.Length);
        var lines = new List<string>();
        DateTime until = DateTime.Now.AddSeconds(60);
        while (DateTime.Now < until)
        {
            int i;
            // Complete CRLF lines are consumed from pending. A partial line stays there, as do
            // lines after the "%", and later calls see them.
            while ((i = pending.IndexOf("\r\n")) >= 0)
            {
                string r = pending.Substring(0, i);
                pending = pending.Substring(i + 2);
                // Lines with other tags are dropped. The closing "%" line starts with the tag, so
                // it is included in the result.
                if (r.StartsWith(tag)) lines.Add(r);
                if (r == tag + " %") return lines;
            }
            var buf = new byte[4096];
            try
            {
                int n = s.Read(buf, 0, buf.Length);
                // A read of zero bytes means the peer closed; breaking out ends in the
                // TimeoutException below.
                if (n <= 0) break;
                pending += Encoding.ASCII.GetString(buf, 0, n);
            }
            catch (IOException) { }
        }
        // The message carries every tagged line gathered so far, which helps show where the reply
        // stalled.
        throw new TimeoutException(line + ": " + string.Join(" | ", lines));
    }

    public void Dispose()
    {
        c.Close();
    }
}
