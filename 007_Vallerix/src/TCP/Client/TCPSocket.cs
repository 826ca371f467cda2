/*
 * Wraps one connected TcpClient and moves bytes between it and two in-memory byte queues on a
 * dedicated listener thread. Output appends to the send queue under m_sendLock, and Input and
 * BytesToRead drain or count the receive queue under m_receiveLock. About every millisecond the
 * listener thread reads available data into the receive queue, drains the send queue into a
 * buffer, writes it and polls for a peer disconnect. When the peer closes, an exception occurs or
 * StopSocketListener runs, m_markedForDeletion becomes true, and the owner polls it through
 * IsMarkedForDeletion. StartSocketListener must be called after construction before any bytes
 * move.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Net.Sockets;
using System.Reflection;
using System.Text;
using System.Threading;
using Trace = Vallerix.Diagnostics.Trace;

namespace Vallerix.TCP.Client
{
   internal class TCPSocket
   {
		// to help us derive the correct trace info
		static string source = Assembly.GetExecutingAssembly().GetName().Name;
		static string version = Assembly.GetExecutingAssembly().GetName().Version.ToString();
		static int baseId = 5000;

		private Object m_receiveLock = new Object();
		private Object m_sendLock = new Object();
		/// <summary>
		/// Queues of single bytes, so message boundaries from reads and writes are not kept.
		/// </summary>
		private Queue<byte> m_receiveQueue = new Queue<byte>();
		private Queue<byte> m_sendQueue = new Queue<byte>();

		private TcpClient m_clientSocket;
		private NetworkStream m_networkStream;
		private bool m_stopClient;
		private Thread m_clientListenerThread;


		/// <summary>
		/// Becomes true on any kind of shutdown and is never cleared.
		/// </summary>
		private bool m_markedForDeletion;
		private DateTime m_lastReceiveDateTime;
		private DateTime m_currentReceiveDateTime;
		private DateTime m_lastSendDateTime;
		private DateTime m_currentSendDateTime;

		/// <summary>
		/// Only stores the socket; no I/O happens until StartSocketListener.
		/// </summary>
		public TCPSocket(TcpClient clientSocket)
		{
			// establish socket in connected state
			this.m_clientSocket = clientSocket;
		}

		~TCPSocket()
		{
			this.StopSocketListener();
		}

		/// <summary>
		/// With a null socket no thread starts, and the instance is not marked for deletion either.
		/// </summary>
		public void StartSocketListener()
		{
			if (this.m_clientSocket == null)
			{
				Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId, "Invalid socket, start socket request ignored");
				return;
			}

			Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId, "Start socket request");
			m_clientListenerThread = new Thread(new ThreadStart(SocketListenerThreadStart));
			m_clientListenerThread.Name = "Vallerix.TCP.Client.TCPSocketListener";
			m_clientListenerThread.Start();
		}

		public int BytesToRead()
		{
			int count = 0;
			bool lockTaken = false;
			try
			{
				Monitor.Enter(m_receiveLock, ref lockTaken);
				count = m_receiveQueue.Count;
			}
			finally
			{
				if (lockTaken)
				{
					Monitor.Exit(m_receiveLock);
				}
			}
			return count;
		}

		/// <summary>
		/// Returns every queued byte in arrival order. For example, after two reads of 3 and 2
		/// bytes it returns a 5-byte array and BytesToRead drops to 0.
		/// </summary>
		public byte[] Input()
		{
			int count = 0;
			byte[] dataIn;
			byte data;
			int i;

			bool lockTaken = false;
			try
			{
				Monitor.Enter(m_receiveLock, ref lockTaken);
				count = m_receiveQueue.Count;
				if (count > 0)
				{
					dataIn = new byte[count];
					for (i = 0; i < count; i++)
					{
						data = m_receiveQueue.Dequeue();
						dataIn[i] = data;
					}
				}
				else
				{
					dataIn = new byte[0];
				}
			}
			finally
			{
				if (lockTaken)
				{
					Monitor.Exit(m_receiveLock);
				}
			}
			return dataIn;
		}

		/// <summary>
		/// Null is ignored. The bytes are copied into the queue, so the caller may reuse the array.
		/// </summary>
		public void Output(byte[] data)
		{
			if (data != null)
			{
				bool lockTaken = false;
				try
				{
					Monitor.Enter(m_sendLock, ref lockTaken);
					foreach (var item in data)
					{
						m_sendQueue.Enqueue(item);
					}
				}
				finally
				{
					if (lockTaken)
					{
						Monitor.Exit(m_sendLock);
					}
				}
			}
		}

		private void SocketListenerThreadStart()
		{
			int byteCountRead = 0;
			string error = null;
			byte[] dataRead = new byte[1024];
			byte[] dataToSend = new byte[1024];
			Int32 byteCountToSend = 0;
			byte data;

			// StopSocketListener may already have closed the socket
			try
			{
				// GetStream throws if the socket is already closed or not connected. Marking for
				// deletion lets the owner purge this instance.
				this.m_networkStream = this.m_clientSocket.GetStream();
			}
			catch (Exception exGeneral)
			{
				Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId, "Connection closed before start: " + exGeneral.ToString());
				m_markedForDeletion = true;
				return;
			}
			this.m_lastReceiveDateTime = DateTime.Now;
			this.m_currentReceiveDateTime = DateTime.Now;
			this.m_lastSendDateTime = DateTime.Now;
			this.m_currentSendDateTime = DateTime.Now;
			while (!this.m_stopClient)
			{
				try
				{
					// Reads only when data is waiting, so Read does not block and the same loop
					// can keep sending.
					if (this.m_networkStream.DataAvailable)
					{
						// Takes at most 1024 bytes per pass; larger arrivals are picked up over
						// later passes.
						byteCountRead = this.m_networkStream.Read(dataRead, 0, dataRead.Length);
						if (byteCountRead <= 0)
						{
							// not currently doing peek read, 0 returned here indicates shut down on the other side
							this.m_stopClient = true;
							this.m_markedForDeletion = true;
							break;
						}
						else
						{
							m_currentReceiveDateTime = DateTime.Now;
							// ASCII decoding here is for the trace text only; the queued bytes are
							// raw.
							Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId, "Socket received data(" + byteCountRead + ": " + ASCIIEncoding.ASCII.GetString(dataRead, 0, byteCountRead) + ")");
						}
						bool lockTaken = false;
						try
						{
							Monitor.Enter(m_receiveLock, ref lockTaken);
							for (int i = 0; i < byteCountRead; i++)
							{
								data = dataRead[i];
								m_receiveQueue.Enqueue(data);
							}
						}
						finally
						{
							if (lockTaken)
							{
								Monitor.Exit(m_receiveLock);
							}
						}
					}

					bool lockTaken1 = false;
					byteCountToSend = 0;
					try
					{
						Monitor.Enter(m_sendLock, ref lockTaken1);
						if (m_sendQueue.Count > 0)
						{
							byteCountToSend = m_sendQueue.Count;
							// The buffer grows to twice the queued count and never shrinks. For
							// example, 1500 queued bytes exceed 1024, so a 3000-byte buffer is
							// made.
							if (byteCountToSend > dataToSend.Length)
							{
								dataToSend = new byte[byteCountToSend * 2];
							}
							for (int i = 0; i < byteCountToSend; i++)
							{
								data = m_sendQueue.Dequeue();
								dataToSend[i] = data;
							}
							this.m_currentSendDateTime = DateTime.Now;
						}
					}
					finally
					{
						if (lockTaken1)
						{
							Monitor.Exit(m_sendLock);
						}
					}
					// The write happens outside the send lock: a peer that stops reading blocks
					// only this thread, and StopSocketListener can still close the socket.
					if (byteCountToSend > 0)
					{
						Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId, "Socket sent data(" + byteCountToSend + ": " + ASCIIEncoding.ASCII.GetString(dataToSend, 0, byteCountToSend) + ")");
						this.m_networkStream.Write(dataToSend, 0, byteCountToSend);
					}

					// check if the client has disconnected
					if (this.m_clientSocket.Client.Poll(1, SelectMode.SelectRead) && (this.m_clientSocket.Available == 0))
					{
						// A socket that polls readable with nothing available has been closed or
						// reset by the peer.
						this.m_stopClient = true;
					}
				}
				catch (Exception exGeneral)
				{
					// Any failure, such as a write to a socket closed by StopSocketListener, ends
					// the loop and is traced below.
					error = exGeneral.ToString();
					this.m_stopClient = true;
				}
				// The 1 ms sleep turns the loop into a poll instead of a busy spin.
				Thread.Sleep(1);
			}
			if (error != null)
			{
				Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId, "Connection closed unexpectedly with error: " + error);
			}
			else
			{
				Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId, "Connection closed");
			}
			// Set on every exit from the loop, so the owner's purging thread discards this
			// instance.
			m_markedForDeletion = true;
		}

		/// <summary>
		/// Takes the receive lock and then the send lock, so no Input or Output runs during the
		/// close. A second call finds m_clientSocket null and only traces.
		/// </summary>
		public void StopSocketListener()
		{
			Thread listener = null;
			bool lockTaken = false;
			try
			{
				Monitor.Enter(m_receiveLock, ref lockTaken);
				bool lockTaken1 = false;
				try
				{
					Monitor.Enter(m_sendLock, ref lockTaken1);

					if (this.m_clientSocket == null)
					{
						Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId, "Already stopped, stop socket request ignored");
					}
					else
					{
						Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId, "Stop socket request");
						this.m_stopClient = true;
						this.m_clientSocket.Close();
						listener = this.m_clientListenerThread;
						this.m_clientListenerThread = null;
						this.m_clientSocket = null;
						this.m_markedForDeletion = true;
					}
				}
				finally
				{
					if (lockTaken1)
					{
						Monitor.Exit(m_sendLock);
					}
				}
			}
			finally
			{
				if (lockTaken)
				{
					Monitor.Exit(m_receiveLock);
				}
			}
			// The join happens after both locks are released, because the listener thread takes
			// the same locks and would otherwise wait on them until the 1-second timeout forced
			// the abort.
			if (listener != null)
			{
				listener.Join(1000);
				if (listener.IsAlive)
				{
					listener.Abort();
				}
			}
		}

		/// <summary>
		/// Read without a lock; the value only ever changes from false to true.
		/// </summary>
		public bool IsMarkedForDeletion()
		{
			return m_markedForDeletion;
		}
   }
}
