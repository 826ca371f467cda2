/*
 * Wraps a hand terminal reached through HT400Communication as a Vallerix service, with its
 * communication settings kept as XML in the service config dictionary. The constructor calls
 * Start, which creates the communication object and subscribes to its opened, closed and data
 * events; the finalizer calls Stop to detach them. Connect opens the device and waits for the
 * opened handler to set m_lineInit, which Send requires. Incoming data is routed by the
 * unsolicited flag under _qPCKT_Lock: normally it is raised as KeyEvent, but while Send awaits a
 * reply it is queued and the first queued packet becomes the response.
 */
using System;
using System.Diagnostics;
using System.Collections.Generic;
using System.IO;
using System.Threading;
using System.Xml.Serialization;
using Vallerix.Diagnostics;
using Vallerix.BrileLin.Driver.Communication;

namespace Vallerix.BrileLin.Driver
{
	public class HandTerminal : Vallerix.Services.Service, IHandTerminal
	{
		/// <summary>
		/// Raised with the raw data of each packet that arrives outside a Send exchange; handlers
		/// run while _qPCKT_Lock is held.
		/// </summary>
		public delegate void d_KeyEvent(string key);
		public event d_KeyEvent KeyEvent = null;

		/// <summary>
		/// True routes incoming data to KeyEvent, false to _qPCKT; Send clears it for the length of
		/// one exchange, and every read and write of it happens under _qPCKT_Lock.
		/// </summary>
		private bool unsolicited = true;
		private Queue<string> _qPCKT = new Queue<string>();
		private object _qPCKT_Lock = new object();

		private const double HT400_TIMEOUT_ANSWER_COMPLETE = 1000;

		/// <summary>
		/// Start has to run here because Communication, Service_Settings and the load and unload
		/// handlers all dereference the object it creates.
		/// </summary>
		public HandTerminal( int parentID) : base(parentID)
		{
			trace(true, "HT400", "()");
			Start();
		}
		~HandTerminal()
		{
			Stop();
			GC.Collect();
		}

		public override string Service_Name
		{
			get { return "Vallerix.BrileLin.Driver.HT400"; }
		}
		public override long Service_DispatchThreadTime
		{
			get { return 0; }
		}
		public override int Service_Priority
		{
			get { return 2; }
		}
		public override void Service_OnTimerEnabled(ref bool value)
		{
			value = false;
		}
		public override object Service_Settings
		{
			get { return Communication.CommunicationSetting; }
		}
        /// <summary>
        /// Replaces the communication settings with the XML stored under Service_Name; a null
        /// dictionary, a missing key or a deserialization failure leaves the current settings in
        /// place.
        /// </summary>
        protected override void Service_OnLoad(Dictionary<string, string> configs)
        {
            if (configs != null && configs.ContainsKey(Service_Name))
            {
                using (System.IO.StringReader strr = new System.IO.StringReader((configs[Service_Name])))
                {
                    XmlSerializer serializer = new XmlSerializer(Service_Settings.GetType());
                    try
                    {
                        Communication.CommunicationSetting = (Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.HandTerminal.HandTerminal)serializer.Deserialize(strr);
                    }
                    catch
                    {
                    }
                }
            }
        }
        /// <summary>
        /// Writes the current settings back as XML under Service_Name, adding the key when absent;
        /// if serialization throws, the entry ends up null.
        /// </summary>
        protected override void Service_OnUnload(Dictionary<string, string> configs)
        {
            if (configs != null)
            {
                string strone = null;
                using (System.IO.StringWriter strw = new System.IO.StringWriter())
                {
                    XmlSerializer serializer = new XmlSerializer(Service_Settings.GetType());
                    try
                    {
                        serializer.Serialize(strw, Communication.CommunicationSetting);
                        strone = strw.ToString();
                    }
                    catch
                    {
                    }
                }
                if (configs.ContainsKey(Service_Name) == false)
                {
                    configs.Add(Service_Name, null);
                }
                configs[Service_Name] = strone;
            }
        }

		public static string source = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name;
		public static string version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();
		/// <summary>
		/// Event id for every trace line of this class, logged with the assembly name and version
		/// read once when the type loads.
		/// </summary>
		public static int baseId = 4001;
		private void trace(bool value, string method, string error)
		{
			Vallerix.Diagnostics.Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId, Service_Name + "." + method + ": " + error);
		}
		private void Start()
		{
			trace(true, "Start", "()");
			m_HTcomm = new HT400Communication();
			m_HTcomm.CommunicationClosed += new HT400Communication.CommunicationClosedEventHandler(communication_CommunicationClosed);
			m_HTcomm.CommunicationOpened += new HT400Communication.CommunicationOpenedEventHandler(communication_CommunicationOpened);
			m_HTcomm.CommunicationEvent += new HT400Communication.CommunicationEventEventHandler(communication_OnComm);
		}
		private void Stop()
		{
			if (m_HTcomm != null)
			{
				m_HTcomm.CommunicationClosed -= new HT400Communication.CommunicationClosedEventHandler(communication_CommunicationClosed);
				m_HTcomm.CommunicationOpened -= new HT400Communication.CommunicationOpenedEventHandler(communication_CommunicationOpened);
				m_HTcomm.CommunicationEvent -= new HT400Communication.CommunicationEventEventHandler(communication_OnComm);
				m_HTcomm = null;
			}
		}

		/// <summary>
		/// Runs for each received packet; because it holds _qPCKT_Lock, the unsolicited check and
		/// the enqueue cannot interleave with Send switching modes or clearing the queue.
		/// </summary>
		private void communication_OnComm(IDevice sender, DataEventArgs e)
		{
			trace(true, "communication_OnComm", "DATA=" + e.Data);
			lock (_qPCKT_Lock)
			{
				if (unsolicited)
				{
					if (KeyEvent != null) KeyEvent(e.Data);
				}
				else
				{
					_qPCKT.Enqueue(e.Data);
				}
			}
		}
		/// <summary>
		/// Calls Flush on the device before setting m_lineInit, so Connect stops waiting only after
		/// that call has returned.
		/// </summary>
		private void communication_CommunicationOpened(IDevice sender, SettingsEventArgs e)
		{
			trace(true, "CommunicationOpened", "()");
			m_HTcomm.Device.Flush(1000);
			m_lineInit = true;
		}
		private void communication_CommunicationClosed(IDevice sender, EventArgs e)
		{
			trace(true, "CommunicationClosed", "()");
			m_lineInit = false;
		}

		private HT400Communication m_HTcomm = null;
		public HT400Communication  Communication
		{
			get { return m_HTcomm; }
		}
		public bool IsConfigured
		{
			get { return Communication.CommunicationSetting.IsConfigured; }
			set { Communication.CommunicationSetting.IsConfigured = value; }
		}
		public Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.HandTerminal.HandTerminal CommunicationSetting
		{
			get { return this.Communication.CommunicationSetting; }
			set { this.Communication.CommunicationSetting = value; }
		}
		private bool m_lineInit = false;
		/// <summary>
		/// Returns false if Open throws; otherwise it polls m_lineInit every 100 ms for up to 10 s
		/// and returns Open's result, or false on timeout. The wait runs even when Open returned
		/// false.
		/// </summary>
		public bool Connect()
		{
			trace(true, "Connect", "()");
			bool res = false;
			m_lineInit = false;
			try
			{
				res = m_HTcomm.Device.Open();
			}
			catch (Exception)
			{
				m_lineInit = false;
				return res;
			}
			Stopwatch timeOpenWait = new Stopwatch();
			timeOpenWait.Start();
			while (m_lineInit == false)
			{
				Thread.Sleep(100);
				if (timeOpenWait.ElapsedMilliseconds > 10000)
				{
					trace(true, "Connect", "Connect: timeout waiting for comm open event!");
					res = false;
					break;
				}
			}
            Thread.Sleep(100);

			return res;
		}
		/// <summary>
		/// Worker-thread stop flag, handle and lock; the lock also serializes Send calls, so only
		/// one command and reply exchange uses the queue at a time.
		/// </summary>
		private bool m_tmrOnCommProcess_Stop = false;
		private object m_tmrOnCommProcess_Lock = new object();
		private Thread m_tmrOnCommProcess = null;
		/// <summary>
		/// Joins the worker thread if one is set, then closes the device; the result is always
		/// true.
		/// </summary>
		public bool Disconnect()
		{
			trace(true, "Disconnect", "()");
			// stop worker thread
			m_tmrOnCommProcess_Stop = true;
			if (m_tmrOnCommProcess != null)
			{
				m_tmrOnCommProcess_Stop = true;
				JoinThread(ref m_tmrOnCommProcess);
				m_tmrOnCommProcess = null;
			}

			// close line
			m_HTcomm.Device.Close();
			return true;
		}
		/// <summary>
		/// Returns 0 with the reply in response, or -1 with response emptied when the device Send
		/// fails or no packet arrives within HT400_TIMEOUT_ANSWER_COMPLETE; if the line is not open
		/// it returns -1 and leaves response unchanged.
		/// </summary>
		public int Send(string command, ref string response)
		{
			trace(true, "Send", "COMMAND=" + command);

			string pckt_rcvd;
			int lResult = 0;
			if (m_lineInit == false)
			{
				trace(true, "Send", "HT400 line not opened");
				return -1;
			}
			lock (m_tmrOnCommProcess_Lock)
			{
				// Switching to queued mode and clearing the queue in one locked step means only
				// data received after this point can be taken as the reply.
				lock (_qPCKT_Lock)
				{
					unsolicited = false;
					_qPCKT.Clear();
				}
				if (m_HTcomm.Device.Send(command))
				{
					if (ht400_waitPckt(out pckt_rcvd) == false)
					{
						response = "";
						lResult = -1;
					}
					else
					{
						response = pckt_rcvd;
						lResult = 0;
					}
				}
				else
				{
					response = "";
					lResult = -1;
				}
				// From here on, later data, including a reply that arrives after the timeout, goes
				// to KeyEvent again.
				lock (_qPCKT_Lock)
				{
					unsolicited = true;
				}
			}
			return lResult;
		}

		/// <summary>
		/// Waits up to 10 s for the thread, aborts it if it is still alive, and nulls the caller's
		/// reference through ref.
		/// </summary>
		private void JoinThread(ref Thread t)
		{
			if (t != null)
			{
				t.Join(10000);
				if (t.IsAlive)
				{
					t.Abort();
				}
				t = null;
			}
		}
		/// <summary>
		/// Discards queued packets for duration milliseconds, tracing each one; it polls without
		/// sleeping, so it keeps its thread busy for the whole period.
		/// </summary>
		private void qPCKT_Clear(int duration)
		{
			Stopwatch sw = new Stopwatch();
			string pckt = null;
			sw.Start();
			do
			{
				lock (_qPCKT_Lock)
				{
					if (_qPCKT.Count > 0)
					{
						pckt = _qPCKT.Dequeue();
					}
				}
				if (pckt != null)
				{
					trace(true, "ht400CommEventEnabled", "HT400 receive queue was not empty (" + sw.ElapsedMilliseconds + " milliseconds) received: " + pckt);
					pckt = null;
				}
			} while (sw.ElapsedMilliseconds <= duration);
		}
		/// <summary>
		/// Polls the queue about once per millisecond and returns true with the first packet
		/// unchanged, or false with pckt null once more than HT400_TIMEOUT_ANSWER_COMPLETE ms have
		/// passed; for example, a reply queued 40 ms after the call ends the loop on the next pass.
		/// </summary>
		private bool ht400_waitPckt(out string pckt)
		{
			Stopwatch sw = new Stopwatch();
			sw.Start();
			bool gotPCKT = false;
			pckt = null;
			do
			{
				lock (_qPCKT_Lock)
				{
					if (_qPCKT.Count > 0)
					{
						pckt = _qPCKT.Dequeue();
						gotPCKT = true;
					}
				}
				Thread.Sleep(1);
			} while (sw.ElapsedMilliseconds <= HT400_TIMEOUT_ANSWER_COMPLETE
				&& gotPCKT == false);
			trace(true, "ht400_waitPckt", "gotPCKT=" + gotPCKT.ToString() + " PCKT=" + pckt + " Elapsed=" + sw.ElapsedMilliseconds);
			return gotPCKT;
		}
	}
}
