using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Threading;

using System.Net.Sockets;

namespace Vallerix.Cmm.Server
{
    /// <summary>
    /// Serves one attached TcpClient on its own thread, reading up to 1024 bytes per pass and
    /// sending at most one queued buffer per pass.
    /// </summary>
    public class TCPSocketListener : ITCPSocketListener
    {
        /// <summary>
        /// Shared by the client thread, i_Tx and i_Stop, so queueing, dequeuing and teardown never
        /// overlap.
        /// </summary>
        private object m_clientLock = new object();            // Lock for synchronized accessing of the socket and the send queue
        
        // The following variables are used by the thread
        private TcpClient m_clientSocket = null;
        private NetworkStream m_networkStream = null;
        
        private bool m_stopClient;
        private Thread m_clientListenerThread = null;

        // Constants
        private const int SLEEP_LOOP_INTERVAL = 1 * 10;


        Queue<byte[]> txQ = new Queue<byte[]>();    // Queue of data in Bytes to send

        /// <summary>
        /// False until the client thread starts, and false again once it ends; the server polls
        /// this to tell that the client has gone.
        /// </summary>
        private bool isConnected;

        private DateTime m_lastReceiveDateTime;
        private DateTime m_currentReceiveDateTime;
        private DateTime m_lastSendDateTime;
        private DateTime m_currentSendDateTime;


        static string source = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name;
        static string version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();
        static int baseId = 1 * 5000;

        public TCPSocketListener()
        {
        }

        ~TCPSocketListener()
        {
            i_Stop();
        }


        public void i_Start(TcpClient clientSocket)
        {
            lock (m_clientLock)
            {
                // Check there is no current socket attached
                if (m_clientSocket != null)
                {
                    // Only one client at a time; a second socket is ignored and is not closed
                    // here.
                    Vallerix.Diagnostics.Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId, "i_Start: A socket is already started, start socket request ignored");
                    return;
                }
                // Check that the socket is valid
                if (clientSocket == null)
                {
                    Vallerix.Diagnostics.Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId, "i_Start: Invalid socket (NULL), start socket request ignored");
                    return;
                }
                // Okay to proceed so update the class members
                m_clientSocket = clientSocket;
                // Data queued for an earlier client is not sent to this one.
                txQ.Clear();


                // Spawn of a thread to handle the comms to and from the client
                Vallerix.Diagnostics.Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId, "i_Start: Start socket request");

                m_clientListenerThread = new Thread(new ThreadStart(SocketListenerThreadStart));
                m_clientListenerThread.Name = "Vallerix.Cmm.Server.Ipp.TCPSocketListener.ClientPoll";
                m_clientListenerThread.Start();
            }
        }

        // The following function does the data transmission to and from
        // the client
        private void SocketListenerThreadStart()
        {
            int size = 0;
            byte[] d;
            // Reads larger than 1024 bytes arrive as several o_Rx calls over several passes.
            byte[] buffer = new byte[1024];

            string errorString = null;
            Exception eReturned = null;

            // Get a stream for writing and reading; i_Stop may already have closed the socket
            try
            {
                m_networkStream = m_clientSocket.GetStream();
            }
            catch (Exception e)
            {
                Vallerix.Diagnostics.Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId, "Connection closed before start: " + e.ToString());
                return;
            }

            m_lastReceiveDateTime = DateTime.Now;
            m_currentReceiveDateTime = DateTime.Now;
            m_lastSendDateTime = DateTime.Now;
            m_currentSendDateTime = DateTime.Now;

            // Initialise the flags
            m_stopClient = false;
            // Set inside the thread, so the first connection poll right after i_Start can still
            // see false.
            isConnected = true;

            // Keep going until the thread is asked to stop
            while (!m_stopClient)            // MAIN LOOP
            {

                byte[] dta;
                d = null;
                try
                {
                    // o_Rx is raised while the lock is held, so a handler that calls i_Tx runs on
                    // this same thread and re-enters the lock.
                    lock (m_clientLock)
                    {
                        // Read the bytes available on the socket
                        if (m_networkStream.DataAvailable)
                        {
                            // DataAvailable was checked first, so this Read does not block; a zero
                            // result means the peer closed the connection.
                            size = m_networkStream.Read(buffer, 0, buffer.Length);
                            if (size > 0)
                            {
                                m_currentReceiveDateTime = DateTime.Now;
                                if (o_Rx != null)
                                {
                                    // A fresh copy is handed out because the receive buffer is
                                    // reused on the next read.
                                    dta = new byte[size];
                                    Array.Copy(buffer, dta, size);
                                    Vallerix.Diagnostics.Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId, "o_Rx(data)");
                                    o_Rx(dta);
                                }
                            }
                            else
                            {
                                // Connection has been closed by client
                                m_stopClient = true;
                                break;
                            }
                        }

                        if (txQ.Count > 0)
                        {
                            // Only one buffer is sent per 10 ms pass, so a long queue drains
                            // slowly.
                            d = txQ.Dequeue();
                            m_currentSendDateTime = DateTime.Now;
                        }

                        // Check whether the client has closed the connection without informing us
                        if (m_clientSocket.Client.Poll(1, SelectMode.SelectRead) && (m_clientSocket.Available == 0))
                        {
                            // Set an exit condition
                            m_stopClient = true;
                        }
                    }

                    // Written outside the lock: a peer that stops reading blocks only this
                    // thread, and i_Stop can still close the socket, which ends the write.
                    if (d != null)
                    {
                        m_networkStream.Write(d, 0, d.Length);
                    }
                }
                catch (Exception e)
                {
                    eReturned = e;
                    errorString = "An error occurred...";
                    m_stopClient = true;
                }
                Thread.Sleep(SLEEP_LOOP_INTERVAL);
            }

            // Report the end of the connection
            if (errorString != null)
            {
                if (eReturned != null)
                {
                    errorString = errorString + " " + eReturned.ToString();
                }
                Vallerix.Diagnostics.Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId, "Connection closed unexpectedly with error: " + errorString);
                if (o_Error != null)
                {
                    o_Error(errorString);
                }
            }
            else
            {
                Vallerix.Diagnostics.Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId, "Connection closed");
            }
            if (o_Status != null)
            {
                o_Status("Connection Closed");
            }

            // Cleared last, after the close has been reported, so the server detaches the socket
            // only after the status events have been raised.
            isConnected = false;
        }


        public void i_Stop()
        {
            Thread listener = null;
            lock (m_clientLock)
            {
                // Check whether there is a socket to close
                if (m_clientSocket != null)
                {
                    // Request the termination of the client handling thread then tear down the Comms channels
                    Vallerix.Diagnostics.Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId, "i_Stop: Stop socket request");
                    m_stopClient = true;
                    // Closing the socket makes any blocked stream call on the client thread fail,
                    // so the loop ends.
                    m_clientSocket.Close();
                    listener = m_clientListenerThread;
                    m_clientListenerThread = null;
                    // Clearing this allows the next i_Start to attach a new client.
                    m_clientSocket = null;
                }
            }
            // The client thread needs the lock, so it gets its 1000 ms to exit once the lock is released.
            if (listener != null)
            {
                listener.Join(1000);
                if (listener.IsAlive)
                {
                    listener.Abort();
                }
            }
        }

        public void i_Tx(byte[] data)
        {
            lock (m_clientLock)
            {
                Vallerix.Diagnostics.Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId, "i_Tx(data)");
                // Buffers are sent in the order they were queued.
                txQ.Enqueue(data);
            }
        }

        public event Action<byte[]> o_Rx;
        public event Action<string> o_Error;
        public event Action<string> o_Status;
        public Boolean ro_IsConnected()
        {
            return isConnected;
        }
    }
}
