/*
 * Shows server status, trace messages, tool offsets, position and last error for a server that is
 * started and stopped elsewhere. Callers pass values through the i_ methods, which only format
 * them and store strings under a separate lock per field, with messages going into a queue. A
 * background thread polls every 500 ms, compares each stored string with its control's text and
 * posts any change to the UI thread with BeginInvoke. Clicking the toggle button raises o_Start or
 * o_Stop, and i_Start_Status and i_Stop_Status then set the button's checked state and text.
 * Polling ends once stop_flag is set by disposal, i_Close or the finalizer.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;
using System.Threading;

namespace Vallerix.Cmm.Server
{
    public partial class COMServerControl : UserControl
    {
        /// <summary>
        /// Text that the poller copies onto buttonStart; it starts as the start caption, matching
        /// the designer text.
        /// </summary>
        private string _button = TXT_START_SERVER;

        /// <summary>
        /// These typed delegates give BeginInvoke a target; the constructor creates one instance of
        /// each, and every posted update reuses it.
        /// </summary>
        private delegate void ControlChangeTextAction(Control obj, string text);
        private ControlChangeTextAction _changeText;
        private delegate void TextBoxAppendTextAction(TextBoxBase obj, string text);
        private TextBoxAppendTextAction _appendText;
        private delegate void CheckBoxCheckedAction(CheckBox obj, bool check);
        private CheckBoxCheckedAction _checked;

        private string _status = "";
        /// <summary>
        /// Trace messages waiting to be appended; each poll cycle drains the whole queue.
        /// </summary>
        Queue<string> _messageQ = new Queue<string>();
        private string _eOffsetX = "0";
        private string _eOffsetY = "0";
        private string _eOffsetZ = "0";
        private string _tipRadius = "0";
        private string _x = "0";
        private string _y = "0";
        private string _z = "0";
        private string _lastError = "";
        private bool _button_checked;

        /// <summary>
        /// Each field has its own lock, so a writer waits only while the poller is checking that
        /// same field.
        /// </summary>
        object _lock_button = new object();
        object _lock_status= new object();
        object _lock_messageQ= new object();
        object _lock_eOffsetX= new object();
        object _lock_eOffsetY= new object();
        object _lock_eOffsetZ= new object();
        object _lock_tipRadius= new object();
        object _lock_x= new object();
        object _lock_y= new object();
        object _lock_z= new object();
        object _lock_lastError = new object();

        /// <summary>
        /// The poll loop reads this once per cycle without a lock; the Disposed handler, i_Close
        /// and the finalizer set it.
        /// </summary>
        bool stop_flag = false;

        const string TXT_START_SERVER = "Start Server";
        const string TXT_STOP_SERVER = "Stop Server";
        Thread serverPollingThread = null;
        /// <summary>
        /// When isCOM is true the button is disabled, so the server cannot be started or stopped
        /// from this control. The poller is a background thread so it does not keep the process
        /// alive, and disposal sets stop_flag to end it.
        /// </summary>
        public COMServerControl(bool isCOM)
        {
            InitializeComponent();

            if (isCOM)
                this.buttonStart.Enabled = false;
            else
                this.buttonStart.Enabled = true;

            _changeText = new ControlChangeTextAction(ControlChangeText);
            _appendText = new TextBoxAppendTextAction(ControlAppendText);
            _checked = new CheckBoxCheckedAction(ControlChecked);

            if (serverPollingThread == null)
            {
                serverPollingThread = new Thread(new ThreadStart(this.RefreshGuiPolling));
                serverPollingThread.Name = "Vallerix.Cmm.Server.Ipp.COMServerControl.GUIPoll";
                serverPollingThread.IsBackground = true;
                this.Disposed += delegate { stop_flag = true; };
                serverPollingThread.Start();
            }
        }
        /// <summary>
        /// Raises o_Stop, ends the poll loop, waits up to 10 s for the thread to finish, then
        /// aborts it if it is still running.
        /// </summary>
        ~COMServerControl()
        {
            if (_stop != null)
                _stop();

            stop_flag = true;
            if (serverPollingThread != null)
            {
                serverPollingThread.Join(10000);
                if (serverPollingThread.IsAlive)
                    serverPollingThread.Abort();

                serverPollingThread = null;
            }
        }
        /// <summary>
        /// Only stores the caption; the poller shows it within one 500 ms cycle.
        /// </summary>
        private void Button(string button)
        {
            lock (_lock_button)
            {
                _button = button;
            }
        }
        public void i_Status(string status)
        {
            lock (_lock_status)
            {
                _status = status;
            }
        }
        /// <summary>
        /// No separator is added and queued messages are joined directly, so callers must include
        /// their own line breaks.
        /// </summary>
        public void i_Message(string msg)
        {
            lock (this._lock_messageQ)
            {
                _messageQ.Enqueue(msg);
            }
        }
        private void Tool_Offset_X(string val)
        {
            lock (this._lock_eOffsetX)
            {
                _eOffsetX = val;
            }
        }
        private void Tool_Offset_Y(string val)
        {
            lock (this._lock_eOffsetY)
            {
                _eOffsetY = val;
            }
        }
        private void Tool_Offset_Z(string val)
        {
            lock (this._lock_eOffsetZ)
            {
                _eOffsetZ = val;
            }
        }
        private void Tool_Tip_Radius(string val)
        {
            lock (this._lock_tipRadius)
            {
                _tipRadius = val;
            }
        }
        private void Position_X(string val)
        {
            lock (this._lock_x)
            {
                _x = val;
            }
        }
        private void Position_Y(string val)
        {
            lock (this._lock_y)
            {
                _y = val;
            }
        }
        private void Position_Z(string val)
        {
            lock (this._lock_z)
            {
                _z = val;
            }
        }
        public void i_Error(string val)
        {
            lock (this._lock_lastError)
            {
                _lastError = val;
            }
        }
        /// <summary>
        /// Each value is formatted with three decimals in the invariant culture, so 1.23456 becomes
        /// "1.235" with a dot whatever the user's locale. Each offset is stored under its own lock,
        /// so for one cycle the poller can show a mix of old and new offsets.
        /// </summary>
        public void i_Tool(double EOffX, double EOffY, double EOffZ, double TipR)
        {
            string val = "";
            val = String.Format(System.Globalization.NumberFormatInfo.InvariantInfo, "{0:f3}", EOffX);
            this.Tool_Offset_X(val);
            val = String.Format(System.Globalization.NumberFormatInfo.InvariantInfo, "{0:f3}", EOffY);
            this.Tool_Offset_Y(val);
            val = String.Format(System.Globalization.NumberFormatInfo.InvariantInfo, "{0:f3}", EOffZ);
            this.Tool_Offset_Z(val);
            val = String.Format(System.Globalization.NumberFormatInfo.InvariantInfo, "{0:f3}", TipR);
            this.Tool_Tip_Radius(val);
        }
        /// <summary>
        /// Six decimals in the invariant culture, so 12.5 becomes "12.500000".
        /// </summary>
        public void i_Position(double PosX, double PosY, double PosZ)
        {
            string val = "";
            val = String.Format(System.Globalization.NumberFormatInfo.InvariantInfo, "{0:f6}", PosX);
            this.Position_X(val);
            val = String.Format(System.Globalization.NumberFormatInfo.InvariantInfo, "{0:f6}", PosY);
            this.Position_Y(val);
            val = String.Format(System.Globalization.NumberFormatInfo.InvariantInfo, "{0:f6}", PosZ);
            this.Position_Z(val);
        }
        /// <summary>
        /// Raises o_Stop and ends the poll loop. The control itself stays in place, but its labels
        /// no longer refresh.
        /// </summary>
        public void i_Close()
        {
            if (_stop != null)
                _stop();

            stop_flag = true;
        }
        /// <summary>
        /// With the default AutoCheck, Checked has already toggled when Click fires. A checked
        /// state therefore means the user asked to start the server.
        /// </summary>
        private void buttonStart_Click(object sender, EventArgs e)
        {
            if (this.buttonStart.Checked)
            {
                if (_start != null)
                    _start();
            }
            else
            {
                if (_stop != null)
                    _stop();
            }
        }
        /// <summary>
        /// Unchecks the button on the UI thread and restores the start caption. Position strings
        /// are set to empty so the labels go blank instead of showing stale coordinates.
        /// </summary>
        public void i_Stop_Status()
        {
            this.InvokeAction(_checked, buttonStart, new Object[] { buttonStart, false });
            Button(TXT_START_SERVER);
            Position_X("");
            Position_Y("");
            Position_Z("");
        }
        /// <summary>
        /// Clears the trace box before marking the server as started, so only this session's
        /// messages are shown.
        /// </summary>
        public void i_Start_Status()
        {
            this.InvokeAction(_changeText, textBoxMsg, new Object[] { textBoxMsg, "" });
            this.InvokeAction(_checked, buttonStart, new Object[] { buttonStart, true });
            Button(TXT_STOP_SERVER);
            Position_X("");
            Position_Y("");
            Position_Z("");
        }
        public void i_Load_Status()
        {
        }
        public void i_Unload_Status(string context)
        {
        }
        private void ControlChangeText(Control obj, string text)
        {
            obj.Text = text;
        }
        private void ControlAppendText(TextBoxBase obj, string text)
        {
            obj.AppendText(text);
        }
        private void ControlChecked(CheckBox obj, bool check)
        {
            obj.Checked = check;
        }
        /// <summary>
        /// An update is dropped if the control has no window handle yet. Dropped label text is
        /// posted again on a later cycle because the poller compares again, but drained messages
        /// and checkbox changes are lost. BeginInvoke posts without waiting, so the poller never
        /// blocks on the UI thread.
        /// </summary>
        private void InvokeAction(Delegate del, Control obj, params object[] args)
        {
            if (!obj.IsHandleCreated)
                return;
            obj.BeginInvoke(del, args);
        }
        /// <summary>
        /// The control's Text is read from this background thread only to compare it. Because
        /// updates are posted asynchronously, the next cycle may see the old text and post the same
        /// value again, which just sets the same text twice.
        /// </summary>
        private void RefreshGuiPolling()
        {
            while (!stop_flag)
            {
                lock (_lock_button)
                {
                    if (this.buttonStart.Text != _button)
                        this.InvokeAction(_changeText, buttonStart, new Object[] { buttonStart, _button });
                }
                lock (_lock_status)
                {
                    if (this.labelStatus.Text != _status)
                        this.InvokeAction(_changeText, labelStatus, new Object[] { labelStatus, _status });
                }
                // Messages are joined in FIFO order, so "a\r\n" then "b\r\n" become one AppendText
                // of "a\r\nb\r\n". No call is made when nothing was queued.
                lock (this._lock_messageQ)
                {
                    string msg = "";
                    while (_messageQ.Count > 0)
                        msg += _messageQ.Dequeue();
                    if(msg != "")
                        this.InvokeAction(_appendText, textBoxMsg, new Object[] { textBoxMsg, msg });
                }
                lock (this._lock_eOffsetX)
                {
                    if (this.labelEOffsetX.Text != _eOffsetX)
                        this.InvokeAction(_changeText, labelEOffsetX, new Object[] { labelEOffsetX, this._eOffsetX });
                }
                lock (this._lock_eOffsetY)
                {
                    if (this.labelEOffsetY.Text != _eOffsetY)
                        this.InvokeAction(_changeText, labelEOffsetY, new Object[] { labelEOffsetY, this._eOffsetY });
                }
                lock (this._lock_eOffsetZ)
                {
                    if (this.labelEOffsetZ.Text != _eOffsetZ)
                        this.InvokeAction(_changeText, labelEOffsetZ, new Object[] { labelEOffsetZ, this._eOffsetZ });
                }
                lock (this._lock_tipRadius)
                {
                    if (this.labelTipRadius.Text != _tipRadius)
                        this.InvokeAction(_changeText, labelTipRadius, new Object[] { labelTipRadius, this._tipRadius });
                }
                lock (this._lock_x)
                {
                    if (this.labelX.Text != _x)
                        this.InvokeAction(_changeText, labelX, new Object[] { labelX, this._x });
                }
                lock (this._lock_y)
                {
                    if (this.labelY.Text != _y)
                        this.InvokeAction(_changeText, labelY, new Object[] { labelY, this._y });
                }
                lock (this._lock_z)
                {
                    if (this.labelZ.Text != _z)
                        this.InvokeAction(_changeText, labelZ, new Object[] { labelZ, this._z });
                }
                lock (this._lock_lastError)
                {
                    if (this.labelLastError.Text != _lastError)
                        this.InvokeAction(_changeText, labelLastError, new Object[] { labelLastError, this._lastError });
                }

                // Sets the refresh rate; because stop_flag is checked once per cycle, the thread
                // can take up to about 500 ms to exit after a stop.
                Thread.Sleep(500);
            }
        }
#region events
        /// <summary>
        /// Private backing events hold the subscribers; the public o_Start and o_Stop accessors
        /// only add or remove handlers, so only this class raises them.
        /// </summary>
        private event Action _start;
        private event Action _stop;
        public event Action o_Start  
        {
            add { _start += value; }
            remove { _start -= value; }
        }
        public event Action o_Stop
        {
            add { _stop += value; }
            remove { _stop -= value; }
        }
#endregion events
    }
}
