/*
 * Wraps a probe head reached through PH10Communication as a Vallerix service: Start wires the
 * opened, closed and data events, Connect waits for the opened handler to set m_lineInit, and Send
 * switches incoming data from StatusEvent to a reply queue for one exchange. Alongside this it
 * tracks a manufacturing mode in m_ManufacturingModeEnabled, set by Send for "P2004", cleared for
 * "P", and set when an "S" packet arrives while a reply is awaited. In that mode sent commands are
 * remembered in _qCMD so that packets repeating them can be dropped. phc10_waitPckt cleans each
 * packet and skips empty, status and repeated-command packets before it accepts one as the reply.
 */
using System;
using System.Diagnostics;
using System.Collections.Generic;
using System.IO;
using System.Text.RegularExpressions;
using System.Threading;
using System.Xml.Serialization;
using Vallerix.Diagnostics;
using Vallerix.BrileLin.Driver.Communication;

namespace Vallerix.BrileLin.Driver
{
	public class ProbeHead : Vallerix.Services.Service, IProbeHead
	{
		/// <summary>
		/// Raised with the raw data of each packet arriving outside a Send exchange, while
		/// _qPCKT_Lock is held.
		/// </summary>
		public delegate void d_StatusEvent(string status);
		public event d_StatusEvent StatusEvent = null;

		/// <summary>
		/// True routes incoming data to StatusEvent, false to _qPCKT; it is changed only by Send
		/// and always under _qPCKT_Lock.
		/// </summary>
		private bool unsolicited = true;
		private Queue<string> _qPCKT = new Queue<string>();
		private object _qPCKT_Lock = new object();

		public static string source = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name;
		public static string version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();
		public static int baseId = 4000;

		/// <summary>
		/// ASCII DC1 and DC3, the XON/XOFF flow-control characters, as one-character strings.
		/// </summary>
		private static readonly string XON = ((char)0x0011).ToString();
		private static readonly string XOFF = ((char)0x0013).ToString();

		/// <summary>
		/// Longest wait for an accepted reply in phc10_waitPckt, in milliseconds.
		/// </summary>
		private const double PHC10_TIMEOUT_ANSWER_COMPLETE = 5000;

		/// <summary>
		/// Start must run here because Communication, Service_Settings and the load and unload
		/// handlers all dereference the object it creates.
		/// </summary>
		public ProbeHead( int parentID) : base(parentID)
		{
			trace(true, "ProbeHead", "()");
			Start();
		}
		~ProbeHead()
		{
			Stop();
			GC.Collect();
		}

		public override string Service_Name
		{
			get { return "Vallerix.BrileLin.Driver.ProbeHead"; }
		}
		public override long Service_DispatchThreadTime
		{
			get { return 0; }
		}
		public override int Service_Priority
		{
			get { return 3; }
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
        /// Replaces the settings with the XML stored under Service_Name; a null dictionary, a
        /// missing key or a deserialization failure keeps the current settings.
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
                        Communication.CommunicationSetting = (Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.ProbeHead.ProbeHead)serializer.Deserialize(strr);
                    }
                    catch
                    {
                    }
                }
            }
        }
        /// <summary>
        /// Stores the settings as XML under Service_Name, adding the key if needed; a serialization
        /// failure leaves the entry null.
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
		private void trace(bool value, string method, string error)
		{
			Vallerix.Diagnostics.Trace.TraceEvent(source, version, TraceEventType.Verbose, baseId, Service_Name + "." + method + ": " + error);
		}
		private void Start()
		{
			trace(true, "Start", "()");
			m_PHcomm = new PH10Communication();
			m_PHcomm.CommunicationClosed += new PH10Communication.CommunicationClosedEventHandler( communication_CommunicationClosed );
			m_PHcomm.CommunicationOpened += new PH10Communication.CommunicationOpenedEventHandler(communication_CommunicationOpened);
			m_PHcomm.CommunicationEvent += new PH10Communication.CommunicationEventEventHandler(communication_OnComm);
		}
		private void Stop()
		{
			if (m_PHcomm != null)
			{
				m_PHcomm.CommunicationClosed -= new PH10Communication.CommunicationClosedEventHandler(communication_CommunicationClosed);
				m_PHcomm.CommunicationOpened -= new PH10Communication.CommunicationOpenedEventHandler(communication_CommunicationOpened);
				m_PHcomm.CommunicationEvent -= new PH10Communication.CommunicationEventEventHandler(communication_OnComm);
				m_PHcomm = null;
			}
		}

		/// <summary>
		/// Runs for each received packet; holding _qPCKT_Lock keeps the mode check and the enqueue
		/// consistent with Send's switching and clearing.
		/// </summary>
		private void communication_OnComm(IDevice sender, DataEventArgs e)
		{
			trace(true, "communication_OnComm", "DATA=" + e.Data);
			lock (_qPCKT_Lock)
			{
				if (unsolicited)
				{
					if (StatusEvent != null) StatusEvent(e.Data);
				}
				else
				{
					_qPCKT.Enqueue(e.Data);
				}
			}
		}
		/// <summary>
		/// Calls Flush on the device before setting m_lineInit, so Connect stops waiting only after
		/// that call returns.
		/// </summary>
		private void communication_CommunicationOpened(IDevice sender, SettingsEventArgs e)
		{
			trace(true, "CommunicationOpened", "()");
			m_PHcomm.Device.Flush(1000);
			m_lineInit = true;
		}
		private void communication_CommunicationClosed(IDevice sender, EventArgs e)
		{
			trace(true, "CommunicationClosed", "()");
			m_lineInit = false;
		}

		private PH10Communication  m_PHcomm = null;
		public PH10Communication  Communication
		{
			get { return m_PHcomm; }
		}
		public bool IsConfigured
		{
			get { return Communication.CommunicationSetting.IsConfigured; }
			set { Communication.CommunicationSetting.IsConfigured = value; }
		}
		public Vallerix.Cmm.Server.Interface.Properties.Configuration.Devices.ProbeHead.ProbeHead CommunicationSetting
		{
			get { return this.Communication.CommunicationSetting; }
			set { this.Communication.CommunicationSetting = value; }
		}
		private bool m_lineInit = false;
		/// <summary>
		/// Reset by Connect, set by Send("P2004") or by an "S" packet seen in phc10_waitPckt, and
		/// cleared by Send("P"); it decides whether _qCMD is filled and matched.
		/// </summary>
		private bool m_ManufacturingModeEnabled = false;
		/// <summary>
		/// Clears the mode flag and _qCMD so bookkeeping from an earlier session cannot match new
		/// packets, then opens the device and waits up to 10 s for the opened event; returns false
		/// if Open throws, on timeout, or if the closing "S" exchange fails.
		/// </summary>
		public bool Connect()
		{
			trace(true, "Connect", "()");
			bool res = false;
			m_lineInit = false;
			m_ManufacturingModeEnabled = false;
			_qCMD.Clear();
			try
			{
				res = m_PHcomm.Device.Open();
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
            Thread.Sleep(200);

            // Send("S") takes the default branch with the mode flag off, so "S" is not queued in
            // _qCMD. If the head answers "S", phc10_waitPckt turns the mode on and keeps waiting,
            // so Connect then needs a further accepted packet within 5000 ms.
            if (res)
            {
             string response;
            int e;
            // put PH in factory mode to unlock all commands
                response = "";
                e = Send("S", ref response);
                if (e != 0) { res = false;}
            }
            return res;
		}
		/// <summary>
		/// Worker-thread stop flag, handle and lock; the lock also serializes Send calls so only
		/// one exchange uses the reply queue at a time.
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
			m_PHcomm.Device.Close();
			return true;
		}
		/// <summary>
		/// Returns 0 with the reply in response, or -1 with response emptied when the device Send
		/// fails or no reply is accepted in time; if the line is not open it returns -1 without
		/// touching response.
		/// </summary>
		public int Send(string command, ref string response)
		{
			trace(true, "Send", "COMMAND=" + command);

			string pckt_rcvd;
			int lResult = 0;
			if (m_lineInit == false)
			{
				trace(true, "Send", "PH line not opened");
				return -1;
			}
				lock (m_tmrOnCommProcess_Lock)
				{
					// Switching to queued mode and clearing the queue together means only data
					// received after this point can become the reply.
					lock (_qPCKT_Lock)
					{
						unsolicited = false;
						_qPCKT.Clear();
					}
					if (m_PHcomm.Device.Send(command))
					{
                        switch (command)
                        {
                            // The commands in this switch are not waited on: lResult stays 0,
                            // response is empty, and because unsolicited is restored right after,
                            // any data they cause goes to StatusEvent.
                            case "P2004":   // factory mode ON
                                m_ManufacturingModeEnabled = true;
                                response = "";
                                break;
                            case "P":       // factory mode OFF
                                m_ManufacturingModeEnabled = false;
                                response = "";
                                break;
							case "TT0":		// selfTest motor1 only
                            case "TT250":   // selfTest motor1&2
                            case "LL":      // latch lock
                            case "LU":      // latch unlock
                            case "IE":      // normal mode, speed=1
                            case "II":      // display mode, speed=1
                                response = "";  // no PH response for these commands
                                break;
                            default:
                                // enqueue command if we are in manufacturing mode - the PH only sends responses for
                                // commands, but another parser thread is receiving input packets, so here we are just 
                                // storing the commands to be able to discard the responses from the input packets later,
                                // when PH is in manufacturing mode
                                if (m_ManufacturingModeEnabled)
                                {
                                    _qCMD.Enqueue(command);
                                }
                                // Example in manufacturing mode: after sending "A", _qCMD holds
                                // "A"; if the head first returns "A", phc10_waitPckt drops it and
                                // removes the entry, and the next accepted packet becomes the
                                // response.
                                if (phc10_waitPckt(out pckt_rcvd) == false)
                                {
                                    response = "";
                                    lResult = -1;
                                }
                                else
                                {
                                    response = pckt_rcvd;
                                    lResult = 0;
                                }
                                break;
                        }
					}
					else
					{
						response = "";
						lResult = -1;
					}
					// From here on, later data, including a reply that arrives after the timeout,
					// goes to StatusEvent.
					lock (_qPCKT_Lock)
					{
						unsolicited = true;
					}
				}
			return lResult;
		}

		/// <summary>
		/// Waits up to 10 s for the thread, aborts it if still alive, and nulls the caller's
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
		/// Commands sent in manufacturing mode, oldest first; an entry is removed only when a
		/// packet equals it, and Connect empties the queue.
		/// </summary>
		private Queue<string> _qCMD = new Queue<string>();
		/// <summary>
		/// Discards queued packets for duration milliseconds, tracing each one; it polls without
		/// sleeping.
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
					trace(true, "phCommEventEnabled", "PH receive queue was not empty (" + sw.ElapsedMilliseconds + " milliseconds) received: " + pckt);
					pckt = null;
				}
			} while (sw.ElapsedMilliseconds <= duration);
		}
		/// <summary>
		/// Polls the queue about once per millisecond and accepts the first packet that survives
		/// cleaning and the filters below, returning true with it; otherwise returns false once
		/// more than PHC10_TIMEOUT_ANSWER_COMPLETE ms have passed, with pckt holding the last
		/// packet seen or null.
		/// </summary>
		private bool phc10_waitPckt(out string pckt)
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
                        trace(true, "phc10_waitPckt", "dequeued package "+pckt);
                        // A continue inside a do-while jumps straight to the loop condition, so
                        // these paths skip the 1 ms sleep and check the queue again at once.
                        if (pckt == null) {gotPCKT = false; continue;}
                        // Removes every character outside printable ASCII (space to tilde), then
                        // every asterisk; for example "S*\r\n" becomes "S".
                        pckt = Regex.Replace(pckt, @"[^\u0020-\u007E]+", string.Empty);
                        pckt = Regex.Replace(pckt, @"[\u002A]+", string.Empty);
                        trace(true, "phc10_waitPckt", "cleaned package " + pckt);
                        if (pckt == string.Empty) { gotPCKT = false; continue; }
						if (pckt == XOFF)
						{
							// ignore
							gotPCKT = false;
						}
						else if (pckt == XON)
						{
							// ignore
							gotPCKT = false;
						}
						else if (pckt[0] == '\r') // null and empty pckts are checked earlier to avoid an exception here
						{
							// ignore
							gotPCKT = false;
						}
						else if (pckt[0] == '\n')
						{
							// ignore
							gotPCKT = false;
						}
						else if ((!m_ManufacturingModeEnabled) && (pckt == "S"))
						{
							// PH puts 'S' (status) when detect power up
							m_ManufacturingModeEnabled = true;
							// From now on the mode flag enables the _qCMD matching and the
							// command-name filter for later packets in this and future exchanges.
							trace(true, "phc10_waitPckt", "detected manufacturing mode");
							gotPCKT = false;
						}
						else if ((!m_ManufacturingModeEnabled) && (pckt == "P"))
						{
							// PH puts out answer when exiting factory mode
							gotPCKT = false;
						}
						else if (m_ManufacturingModeEnabled && _qCMD.Count>0 && pckt==_qCMD.Peek())
						{
							// drop responses to commands
							_qCMD.Dequeue();
							// Only the oldest pending command is compared, so repeated commands
							// are dropped only in the order they were sent.
							gotPCKT = false;
						}
						else
						{
							// Any other packet is accepted, except that in manufacturing mode the
							// names of the no-reply commands are dropped as unsolicited output.
							gotPCKT = true;
							if (m_ManufacturingModeEnabled) // for use on early A101K5 models w/o normal mode responses
							{
								// drop unsolicited responses in factory mode
								if (	pckt=="TT0" || pckt=="TT250" || pckt=="LL" || pckt=="LU"
									||	pckt=="IE" || pckt=="II"
									)
								{
									gotPCKT = false;
								}
							}
						}
					}
				}
				// The loop ends on an accepted packet or once more than 5000 ms have elapsed,
				// whichever comes first.
				Thread.Sleep(1);
			} while (sw.ElapsedMilliseconds <= PHC10_TIMEOUT_ANSWER_COMPLETE
				&& gotPCKT == false);
			trace(true, "phc10_waitPckt", "gotPCKT=" + gotPCKT.ToString()+" PCKT="+pckt+" Elapsed="+sw.ElapsedMilliseconds);
			return gotPCKT;
		}
	}
}
