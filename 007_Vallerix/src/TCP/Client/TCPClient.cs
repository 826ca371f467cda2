using System;
using System.Diagnostics;
using System.Net;
using System.Net.Sockets;
using System.Reflection;
using System.Threading;
using Trace = Vallerix.Diagnostics.Trace;

namespace Vallerix.TCP.Client
{
	public class TCPClient
   {
		// to help us derive the correct trace info
		private static string source = Assembly.GetExecutingAssembly().GetName().Name;

		private static string version = Assembly.GetExecutingAssembly().GetName().Version.ToString();

		/// <summary>
		/// Event id passed with every trace event written by this class.
		/// </summary>
		private static int baseId = 5000;

		private static IPAddress DEFAULT_SERVER = IPAddress.Parse("127.0.0.1");

		private static int DEFAULT_PORT = 1294;

		/// <summary>
		/// Endpoint used by the parameterless Start overload.
		/// </summary>
		private static IPEndPoint DEFAULT_IP_END_POINT = new IPEndPoint(DEFAULT_SERVER, DEFAULT_PORT);

		public event EventHandler CommunicationOpened;

		public event EventHandler CommunicationClosed;

		/// <summary>
		/// Serializes Start and Stop. Monitor is reentrant, so Start can call Stop, and Stop can
		/// run on the connect thread, without blocking itself.
		/// </summary>
		private object _StartStop_Lock = new object();

		/// <summary>
		/// Guards _socketListener, which the connect thread replaces, the purging thread discards
		/// and the public I/O methods read.
		/// </summary>
		private object _socketListener_Lock = new object();

		private TcpClient client;

		private IPEndPoint _ipNport;

		/// <summary>
		/// Set by Stop to end the connect loop; the connect thread sets it back to false as it
		/// exits, and Stop does nothing while it is true.
		/// </summary>
		private bool stop_flag;

		private bool started_flag;

		private bool stopPurging_flag;

		/// <summary>
		/// When true, the connect thread makes one new connection attempt on its next pass. It is
		/// set at thread start and by the purging thread after a dead socket is discarded.
		/// </summary>
		private bool post_accept;

		private Thread serverThread;

		private Thread purgingThread;

		private TCPSocket _socketListener;

		public TCPClient()
		{
		}

		/// <summary>
		/// Runs Stop, which does nothing unless started and not already stopping.
		/// </summary>
		~TCPClient()
		{
			this.Stop();
		}

		public bool Started{
			get{
				return this.started_flag;
			}
		}

		public bool IsConnected{
			get{
				// TcpClient.Connected reflects the state as of the last socket operation, so a
				// dropped peer may still read as connected here.
				return this.client != null && this.client.Connected;
			}
		}

		public void Start()
		{
			this.Start(DEFAULT_IP_END_POINT);
		}

		/// <summary>
		/// IPAddress.Parse accepts only literal addresses; a host name throws FormatException
		/// instead of being resolved.
		/// </summary>
		public void Start(string host)
		{
			this.Start(new IPEndPoint(IPAddress.Parse(host), DEFAULT_PORT));
		}

		public void Start(int port)
		{
			this.Start(new IPEndPoint(DEFAULT_SERVER, port));
		}

		public void Start(string host, int port)
		{
			this.Start(new IPEndPoint(IPAddress.Parse(host), port));
		}

		/// <summary>
		/// Returns 0 while no TCPSocket exists, such as before the first connect or between a purge
		/// and the reconnect.
		/// </summary>
		public int BytesToRead()
		{
			int result = 0;
			bool lockTaken = false;
			try
			{
				Monitor.Enter(this._socketListener_Lock, ref lockTaken);
				if (this._socketListener != null)
				{
					result = this._socketListener.BytesToRead();
				}
			}
			finally
			{
				if (lockTaken)
				{
					Monitor.Exit(this._socketListener_Lock);
				}
			}
			return result;
		}

		/// <summary>
		/// Drains everything received so far; returns an empty array when no TCPSocket exists.
		/// </summary>
		public byte[] Input()
		{
			byte[] result;
			bool lockTaken = false;
			try
			{
				Monitor.Enter(this._socketListener_Lock, ref lockTaken);
				if (this._socketListener != null)
				{
					result = this._socketListener.Input();
				}
				else
				{
					result = new byte[0];
				}
			}
			finally
			{
				if (lockTaken)
				{
					Monitor.Exit(this._socketListener_Lock);
				}
			}
			return result;
		}

		/// <summary>
		/// With no current TCPSocket the data is dropped without error.
		/// </summary>
		public void Output(byte[] data)
		{
			bool lockTaken = false;
			try
			{
				Monitor.Enter(this._socketListener_Lock, ref lockTaken);
				if (this._socketListener != null)
				{
					this._socketListener.Output(data);
				}
			}
			finally
			{
				if (lockTaken)
				{
					Monitor.Exit(this._socketListener_Lock);
				}
			}
		}

		/// <summary>
		/// If already started, stops the running connection first and then starts again with the
		/// new endpoint.
		/// </summary>
		private void Start(IPEndPoint ipNport)
		{
			bool lockTaken = false;
			try
			{
				Monitor.Enter(this._StartStop_Lock, ref lockTaken);
				if (this.started_flag)
				{
					Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId, string.Concat(new object[]
					{
						"Already started, stop connection will be called first (",
						ipNport.Address.ToString(),
						":",
						ipNport.Port,
						")"
					}));
					this.Stop();
				}
				Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId, string.Concat(new object[]
				{
					"Start connection request (",
					ipNport.Address.ToString(),
					":",
					ipNport.Port,
					")"
				}));
				this.started_flag = true;
				// The connect thread uses this client for its first attempt, because its local
				// tempClient is still null then.
				this.client = new TcpClient();
				this._ipNport = ipNport;
				this.serverThread = new Thread(new ThreadStart(this.ConnectThreadStart));
				this.serverThread.Name = "Vallerix.TCP.Client.TCPClient.Connect";
				this.serverThread.Start();
				// Cleared before the purging thread starts, since the previous Stop left it true
				// and the new loop would otherwise exit at once.
				this.stopPurging_flag = false;
				this.purgingThread = new Thread(new ThreadStart(this.PurgingThreadStart));
				this.purgingThread.Name = "Vallerix.TCP.Client.TCPClient.PurgingPoll";
				this.purgingThread.Priority = ThreadPriority.Lowest;
				this.purgingThread.Start();
			}
			finally
			{
				if (lockTaken)
				{
					Monitor.Exit(this._StartStop_Lock);
				}
			}
		}

		public void Stop()
		{
			bool lockTaken = false;
			try
			{
				Monitor.Enter(this._StartStop_Lock, ref lockTaken);
				// Acts once per start: a second call, or a call made while stop_flag is still set,
				// does nothing.
				if (!this.stop_flag && this.started_flag)
				{
					Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId, string.Concat(new object[]
					{
						"Stop connection request (",
						this._ipNport.Address.ToString(),
						":",
						this._ipNport.Port,
						")"
					}));
					this.stop_flag = true;
					this.client.Close();
					this.client = null;
					// Stop can run on the connect thread itself, from its disconnect and error
					// paths. Joining the current thread would never return, so the join is skipped
					// there.
					if (this.serverThread != Thread.CurrentThread)
					{
						// Waits up to 10 seconds for the thread to leave its loop, then aborts it.
						this.serverThread.Join(10000);
						if (this.serverThread.IsAlive)
						{
							this.serverThread.Abort();
						}
					}
					this.serverThread = null;
					this.stopPurging_flag = true;
					this.purgingThread.Join(10000);
					if (this.purgingThread.IsAlive)
					{
						this.purgingThread.Abort();
					}
					this.purgingThread = null;
					// Stops the socket only after both threads are gone, so neither can create or
					// discard a TCPSocket afterwards.
					this.StopAllSockets();
					this.started_flag = false;
				}
			}
			finally
			{
				if (lockTaken)
				{
					Monitor.Exit(this._StartStop_Lock);
				}
			}
		}

		private void StopAllSockets()
		{
			bool lockTaken = false;
			try
			{
				Monitor.Enter(this._socketListener_Lock, ref lockTaken);
				if (this._socketListener != null)
				{
					this._socketListener.StopSocketListener();
				}
				this._socketListener = null;
			}
			finally
			{
				if (lockTaken)
				{
					Monitor.Exit(this._socketListener_Lock);
				}
			}
		}

		/// <summary>
		/// Connect loop, polling every 10 ms, runs until stop_flag is set.
		/// </summary>
		private void ConnectThreadStart()
		{
			TcpClient tempClient = null;
			this.post_accept = true;
			while (!this.stop_flag)
			{
				try
				{
					if (this.post_accept)
					{
						this.post_accept = false;
						Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId, string.Concat(new object[]
						{
							"Trying to connect (",
							this._ipNport.Address.ToString(),
							":",
							this._ipNport.Port,
							")"
						}));
						// On a reconnect the previous client was closed by
						// TCPSocket.StopSocketListener, so a fresh TcpClient is needed.
						if (tempClient != null)
						{
							this.client = new TcpClient();
						}
						this.client.Connect(this._ipNport);
						tempClient = this.client;
						bool lockTaken = false;
						try
						{
							Monitor.Enter(this._socketListener_Lock, ref lockTaken);
							// Built and started inside the lock so readers never see a listener
							// that has not yet been started.
							this._socketListener = new TCPSocket(tempClient);
							this._socketListener.StartSocketListener();
						}
						finally
						{
							if (lockTaken)
							{
								Monitor.Exit(this._socketListener_Lock);
							}
						}
						Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId, string.Concat(new object[]
						{
							"Connection established (",
							this._ipNport.Address.ToString(),
							":",
							this._ipNport.Port,
							")"
						}));
						// Copies the delegate so a handler removed between the null check and the
						// call cannot cause a null invocation.
						EventHandler temp = this.CommunicationOpened;
						if (temp != null)
						{
							temp(this, new EventArgs());
						}
					}
					else if (this.client != null && !this.client.Connected && !this.post_accept)
					{
						// A closed client with no reconnect pending is taken as a lost link and
						// stops the whole client.
						this.Stop();
					}
					Thread.Sleep(10);
				}
				catch (SocketException exSocket)
				{
					// Any failure, including a refused connect, stops the client instead of
					// retrying. Stop then sets stop_flag on this thread, which ends the loop.
					Trace.TraceEvent(source, version, TraceEventType.Error, baseId, "Connection error: " + exSocket.ToString());
					if (!this.stop_flag)
					{
						this.Stop();
					}
				}
				catch (Exception exGeneral)
				{
					Trace.TraceEvent(source, version, TraceEventType.Error, baseId, "General error: " + exGeneral.ToString());
					if (!this.stop_flag)
					{
						this.Stop();
					}
				}
			}
			// Reset so a later Start can run a new connect loop and Stop can act again.
			this.stop_flag = false;
		}

		/// <summary>
		/// Every second, discards a TCPSocket that has marked itself for deletion and requests a
		/// reconnect.
		/// </summary>
		private void PurgingThreadStart()
		{
			while (!this.stopPurging_flag)
			{
				bool lockTaken = false;
				try
				{
					Monitor.Enter(this._socketListener_Lock, ref lockTaken);
					if (this._socketListener != null && this._socketListener.IsMarkedForDeletion())
					{
						// Set before the old socket closes: the connect thread reads a closed
						// client as a lost link and stops the whole client.
						this.post_accept = true;
						this._socketListener.StopSocketListener();
						this._socketListener = null;
					}
				}
				finally
				{
					if (lockTaken)
					{
						Monitor.Exit(this._socketListener_Lock);
					}
				}
				// A dead socket is therefore noticed up to about a second late.
				Thread.Sleep(1000);
			}
		}
	}
}
