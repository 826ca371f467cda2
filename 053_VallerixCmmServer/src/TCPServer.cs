/*
 * Accepts TCP clients on a background thread and hands each client, and all traffic, to handlers
 * through events. i_Load and i_Unload move the settings, whose port is read at start, in and out
 * as XML rooted at "tcp". i_Start binds a TcpListener and starts the poll thread. That thread
 * blocks for a client and raises o_Start with it, then on every pass raises o_DeqTx and asks
 * o_IsConnected; once the client is reported gone it raises o_Stop and accepts again. i_Start and
 * i_Stop share _StartStop_Lock, while i_Rx and i_DeqTx only relay bytes to o_EnqRx and o_Tx.
 */
using System;
using System.IO;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Serialization;
using System.Threading;
using System.Net;
using System.Net.Sockets;

using System.Diagnostics;
using System.Reflection;

namespace Vallerix.Cmm.Server
{
    public class TCPServer : ITCPServer
    {
        // Parameters
        private Vallerix.Cmm.Server.Interface.Properties.Server.TCPServer.TCPServer config = new Vallerix.Cmm.Server.Interface.Properties.Server.TCPServer.TCPServer();
        // Members
        private object _StartStop_Lock = new object();
        /// <summary>
        /// Held around the o_Start hand-off and around StopAllSockets, so a server stop cannot
        /// raise o_Stop in the middle of attaching a client.
        /// </summary>
        private object _socketListener_Lock = new object();
        private TcpListener server;
        /// <summary>
        /// Set by i_Stop before the listener is stopped and cleared by i_Start; the poll thread
        /// leaves its loop once it sees it set.
        /// </summary>
        private bool stop_flag;
        /// <summary>
        /// True only after server.Start succeeded; i_Stop does nothing unless it is set.
        /// </summary>
        private bool started_flag;
        private Thread serverThread;
        /// <summary>
        /// Built on the first i_Start from DEFAULT_SERVER and the configured port, then reused by
        /// later starts, so a port loaded after the first start is not applied.
        /// </summary>
        private IPEndPoint ipNport;
        // Constants
        private const int SLEEP_LOOP_INTERVAL = 1 * 10;

        /// <summary>
        /// source, version and baseId identify this assembly in every trace event this class
        /// writes.
        /// </summary>
        static string source = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name;
        static string version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();
        static int baseId = 1 * 5000;

        /// <summary>
        /// IPAddress.Any makes the listener accept on all local interfaces; it is read only when
        /// ipNport is first built.
        /// </summary>
        public static System.Net.IPAddress DEFAULT_SERVER = System.Net.IPAddress.Any;

        public TCPServer()
        {
        }

        ~TCPServer()
        {
            i_Stop();
        }

        /// <summary>
        /// True from a successful bind in i_Start until i_Stop completes.
        /// </summary>
        public bool Started
        {
            get { return started_flag; }
        }

        #region ITCPServer interface

        #region Necessary functions to support XML save and restore
        /// <summary>
        /// Does nothing for a null context or for XML whose root is not "tcp"; otherwise the
        /// deserialized settings replace config. For example, "&lt;udp/&gt;" leaves config
        /// unchanged, while "&lt;tcp&gt;...&lt;/tcp&gt;" replaces it.
        /// </summary>
        public void i_Load(string context)
        {


            string root = "tcp";

            if (context != null)
            {
                // Check whether the XML belongs to this object
                using (StringReader reader = new StringReader(context))
                {
                    // A parse failure is swallowed here and falls through to deserialization,
                    // which then also fails quietly and leaves config as it was.
                    try
                    {
                        XmlDocument doc = new XmlDocument();
                        // A null resolver keeps the document from loading external DTDs or
                        // entities while the root is checked.
                        doc.XmlResolver = null;
                        doc.Load(reader);

                        XmlElement rootElement = doc.DocumentElement;
                        if (rootElement.Name != root)
                        {
                            return; // Disregard XML
                        }
                    }
                    catch
                    {
                    }
                }

                // XML seems to belong to this object
                using (StringReader reader = new StringReader(context))
                {
                    // Overriding the root name makes the settings type read an element named "tcp"
                    // rather than its own type name; i_Unload writes with the same root, so its
                    // output loads back here.
                    XmlSerializer serializer = new XmlSerializer(config.GetType(), new XmlRootAttribute(root));
                    try
                    {
                        config = (Interface.Properties.Server.TCPServer.TCPServer)serializer.Deserialize(reader);
                    }
                    catch // Disregard deserialization errors
                    {
                    }
                }
            }
        }

        /// <summary>
        /// Raises o_Unloaded with the root name and the serialized settings; the event still fires,
        /// with a null context, when config is null or serialization throws.
        /// </summary>
        public void i_Unload()
        {
            string context = null;
            string root = "tcp";
            if(config!=null)
            {
                try
                {
                    using (StringWriter writer = new StringWriter())
                    {
                        XmlSerializer serializer = new XmlSerializer(config.GetType(), new XmlRootAttribute(root));
                        try
                        {
                            serializer.Serialize(writer, config);
                            context = writer.ToString();
                        }
                        catch
                        {
                        }
                    }
                }
                catch
                {
                }
            }

            if (o_Unloaded != null)
            {
                o_Unloaded(root, context);
            }
        }

        public event Action<string, string> o_Unloaded;
        #endregion

        #region Server start, stop and error functions
        public void i_Start()
        {
            lock (_StartStop_Lock)
            {
                try
                {
                    if (started_flag)
                    {
                        // The monitor is re-entrant, so calling i_Stop while this thread holds
                        // _StartStop_Lock does not deadlock.
                        Vallerix.Diagnostics.Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId, "Already started, stop server will be called first (" + IPAddress.Parse(((System.Net.IPEndPoint)server.LocalEndpoint).Address.ToString()) + ":" + ((System.Net.IPEndPoint)server.LocalEndpoint).Port.ToString() + ")");
                        i_Stop();
                    }
                    if(config == null)
                    {
                        config = new Interface.Properties.Server.TCPServer.TCPServer();
                    }
                    if(ipNport == null)
                    {
                        ipNport = new IPEndPoint(DEFAULT_SERVER, config.TCP.Port);
                    }
                    // Each start builds a fresh TcpListener on the saved endpoint; any previous
                    // one was stopped by i_Stop.
                    this.server = new TcpListener(ipNport);
                    Vallerix.Diagnostics.Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId, "Start server request (" + IPAddress.Parse(((System.Net.IPEndPoint)server.LocalEndpoint).Address.ToString()) + ":" + ((IPEndPoint)server.LocalEndpoint).Port.ToString() + ")");
                    // Marked as started only once server.Start has bound the port, so a failed
                    // bind leaves the server treated as not running.
                    stop_flag = false;
                    server.Start();
                    started_flag = true;
                    // The poll thread starts only after the bind succeeded.
                    serverThread = new Thread(new ThreadStart(ServerThreadStart));
                    serverThread.Name = "Vallerix.Cmm.Server.Ipp.TCPServer.ListenPoll";
                    serverThread.Start();
                }
                catch (Exception e)
                {
                    // Bind and other start failures go to o_Error; if the bind failed,
                    // started_flag stays false.
                    i_Error(e.Message);
                }
            }
        }


        /// <summary>
        /// Does nothing unless the server is started and not already stopping, so repeated calls,
        /// serialized by the lock, tear it down only once.
        /// </summary>
        public void i_Stop()
        {
            lock (_StartStop_Lock)
            {
                try
                {
                    if (!stop_flag && started_flag)
                    {
                        Vallerix.Diagnostics.Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId, "Stop server request (" + IPAddress.Parse(((System.Net.IPEndPoint)server.LocalEndpoint).Address.ToString()) + ":" + ((System.Net.IPEndPoint)server.LocalEndpoint).Port.ToString() + ")");
                        // stop_flag is set before server.Stop, so the SocketException this raises
                        // in the blocked AcceptTcpClient counts as a requested stop and does not
                        // call i_Stop again.
                        stop_flag = true;
                        server.Stop();
                        // Waits up to 10 seconds for the poll thread to leave its loop before
                        // forcing it to end.
                        serverThread.Join(10000);
                        if (serverThread.IsAlive)
                        {
                            serverThread.Abort();
                        }
                        serverThread = null;
                        // Client handlers are detached after the listener is stopped and the poll
                        // thread has been waited for.
                        StopAllSockets();

                        started_flag = false;

                        if (o_Status != null)
                        {
                            o_Status("Server Stopped");
                        }
                    }
                }
                catch (Exception e)
                {
                    i_Error(e.Message);
                }
            }
        }
        #endregion

        #region Socket start, stop and error functions
        private void StopAllSockets()
        {
            // Shares the hand-off lock with the accept path, so o_Stop is not raised while a new
            // client is being given to o_Start.
            lock (_socketListener_Lock)
            {
                if (o_Stop != null)
                {
                    o_Stop();
                }

            }
        }
        #endregion

        #region ServerListen thread and networkStream to socketListerner
        /// <summary>
        /// listen_flag says whether to accept a new client, poll_flag holds the last o_IsConnected
        /// answer, and skipListenForOne gives a freshly accepted client one extra pass to report
        /// itself connected.
        /// </summary>
        private void ServerThreadStart()
        {
            TcpClient newClientSocket = null;
            bool listen_flag = true;
            bool poll_flag = false;
            bool skipListenForOne = false;

            while (!stop_flag)
            {
                try
                {
                    if(listen_flag && !skipListenForOne)
                    {
                        if(o_Status != null)
                        {
                            o_Status("Waiting for connection ...");
                        }
                        Vallerix.Diagnostics.Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId, "Waiting for connection (" + IPAddress.Parse(((System.Net.IPEndPoint)server.LocalEndpoint).Address.ToString()) + ":" + ((IPEndPoint)server.LocalEndpoint).Port.ToString() + ")");
                        // Listen for a client to connect
                        newClientSocket = server.AcceptTcpClient();
                        // Hand the new socket to the socket listener
                        lock (_socketListener_Lock)
                        {
                            if (o_Start != null)
                            {
                                o_Start(newClientSocket);
                            }
                            Vallerix.Diagnostics.Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId, "Client Connected (" + IPAddress.Parse(((System.Net.IPEndPoint)newClientSocket.Client.RemoteEndPoint).Address.ToString()) + ":" + ((IPEndPoint)newClientSocket.Client.RemoteEndPoint).Port.ToString() + ")");
                        }
                        if (o_Status != null)
                        {
                            o_Status("Client Connected");
                        }
                    }

                    // This should always be called
                    if (o_DeqTx != null)
                    {
                        // Raised on every pass, whether or not a client is connected, about every
                        // 10 ms plus the time spent in handlers.
                        o_DeqTx();
                    }
                    if (o_IsConnected != null)
                    {
                        // Without a subscriber poll_flag stays false, so each client is kept for
                        // two passes and then o_Stop is raised.
                        poll_flag = o_IsConnected();
                    }

                    // Worked case: after an accept, a false first answer sets skipListenForOne. On
                    // the next pass, true clears both flags and keeps the client, while false
                    // raises o_Stop and reopens accepting.
                    if (listen_flag && !poll_flag && !skipListenForOne)
                    {
                        skipListenForOne = true;
                    }
                    else
                    {
                        // From here no new client is accepted while poll_flag stays true; the
                        // first false raises o_Stop and accepting resumes on the next pass.
                        listen_flag = false;
                        skipListenForOne = false;
                        if (!poll_flag)
                        {
                            listen_flag = true;

                            if (o_Stop != null)
                            {
                                o_Stop();
                            }
                        }
                    }
                }
                catch (SocketException e)
                {
                    Vallerix.Diagnostics.Trace.TraceEvent(source, version, TraceEventType.Error, baseId, "Connection error: " + e.ToString());
                    if (!stop_flag)
                    {
                        i_Stop();
                    }
                }
                catch (Exception e)
                {
                    // Any other failure, including one thrown by an event handler, stops the whole
                    // server.
                    Vallerix.Diagnostics.Trace.TraceEvent(source, version, TraceEventType.Error, baseId, "General error: " + e.ToString());
                    i_Stop();
                }
                // The pause also follows an error, and the loop then ends once stop_flag is set.
                Thread.Sleep(SLEEP_LOOP_INTERVAL);
            }
        }
        #endregion

        public event Action<TcpClient> o_Start;
        public event Action o_Stop;

        /// <summary>
        /// Client bytes go straight to o_EnqRx; with no subscriber they are dropped.
        /// </summary>
        public void i_Rx(byte[] data)
        {
            if (o_EnqRx != null)
            {
                o_EnqRx(data);
            }
        }
        public event Action<byte[]> o_Tx;

        /// <summary>
        /// Also receives failures from i_Start and i_Stop; without a subscriber they are discarded.
        /// </summary>
        public void i_Error(string err)
        {
            if (o_Error != null)
            {
                o_Error(err);
            }
        }
        public void i_Status(string sts)
        {
            if (o_Status != null)
            {
                o_Status(sts);
            }
        }

        #endregion

        /// <summary>
        /// Outgoing bytes go straight to o_Tx; with no subscriber they are dropped.
        /// </summary>
        public void i_DeqTx(byte[] data)
        {
            if (o_Tx != null)
            {
                o_Tx(data);
            }
        }
        public event Action o_DeqTx;
        public event Action<byte[]> o_EnqRx;
        public event Action<string> o_Error;
        public event Action<string> o_Status;
        /// <summary>
        /// Asked once per poll pass; a false answer ends the current client's session.
        /// </summary>
        public event Func<Boolean> o_IsConnected;
    }
}
