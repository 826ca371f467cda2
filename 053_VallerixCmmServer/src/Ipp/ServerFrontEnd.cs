/*
 * Turns inbound ASCII bytes or typed text into lines and raises them on o_Parse, routes parsed
 * transactions to one of two queue events by tag type, and turns responses into outbound text,
 * bytes and XML. The i_ methods are inputs from the surrounding program and the o_ events are
 * outputs it wires up, so the class holds no queues itself. A background thread started by i_Start
 * raises o_DeqRx and o_DeqR on every pass. Received bytes and typed commands keep their partial
 * lines in separate buffers. i_Start must run before i_CommandXml, or before i_DeqR while
 * o_ResponseXml has a handler, because it creates both serializers.
 */
using System;
using System.Linq;
using System.Text;
using System.Threading;
using System.Xml.Serialization;
using System.IO;
using Vallerix.Cmm.Server.Interface;
using Vallerix.Diagnostics;
using System.Diagnostics;

namespace Vallerix.Cmm.Server.Ipp
{
    public class ServerFrontEnd : IServerFrontEnd
    {
        #region Private

        /// <summary>
        /// Milliseconds the poll loop sleeps after each pass, which caps an idle loop at about 100
        /// passes per second.
        /// </summary>
        private const int SLEEP_LOOP_INTERVAL = 10;
        private Thread t;

        /// <summary>
        /// Partial line of received characters, kept across i_DeqRx calls until a '\r' arrives;
        /// null stands for empty, and appending a char to null yields just that char.
        /// </summary>
        private string buffer;
        private string buffer_cmd;

        /// <summary>
        /// Assembly name and version passed to Trace.TraceEvent together with baseId when the poll
        /// loop fails.
        /// </summary>
        private static string source = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name;
        private static string version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();
        private static int baseId = 1000;

        private bool loaded;
        /// <summary>
        /// Starts true, is set false by the worker when it begins, and is set true by t_Stop or by
        /// the worker after an exception; the loop reads it once per pass.
        /// </summary>
        private bool t_stop = true;
        XmlSerializer cmdser = null;
        XmlSerializer resser = null;

        #endregion

        #region IServerFrontEnd Members

        /// <summary>
        /// loaded is set only after the o_Load handlers return, so a throwing handler leaves it
        /// false and skips o_Loaded.
        /// </summary>
        public void i_Load(string context)
        {
            if (o_Load != null)
                o_Load(context);
            loaded = true;
            if (o_Loaded != null)
                o_Loaded();
        }

        public void i_Unload()
        {
            if (o_Unload != null)
                o_Unload();
            loaded = false;

        }

        public void i_Unloaded(string name, string context)
        {
            if (o_Unloaded != null)
                o_Unloaded(name, context);
        }

        public event Action<string> o_Load;
        public event Action o_Unload;
            
        public void i_Start()
        {
            // Stops any earlier worker first, so calling i_Start twice still leaves a single poll
            // thread.
            t_Stop();

            t = new Thread(t_Start);
            t.Name = "Vallerix.Cmm.Server.Ipp.ServerFrontEnd";
            cmdser = new XmlSerializer(typeof(Command));
            resser = new XmlSerializer(typeof(Response));

            // The thread starts before o_Start and o_Started are raised, but nothing waits for the
            // loop to run its first pass.
            t.Start();

            if (o_Start != null)
                o_Start();
            if (o_Started != null)
                o_Started();
        }

        private void t_Start()
        {
            t_stop = false;

            while (!t_stop)
            {
                try
                {
                    if (o_DeqRx != null)
                        o_DeqRx();

                    if (o_DeqR != null)
                        o_DeqR();
                }
                catch (Exception ex)
                {
                    // Any exception from a dequeue handler ends the loop after this pass's sleep,
                    // and polling resumes only through another i_Start.
                    t_stop = true;

                    string s = "ServerFrontEnd.Poll: " + ex.Message;
                    Vallerix.Diagnostics.Trace.TraceEvent(source, version,
                        TraceEventType.Error, baseId, s);
                    i_Error(s);
                }

                Thread.Sleep(SLEEP_LOOP_INTERVAL);
            }
        }

        private void t_Stop()
        {
            if (t != null)
            {
                t_stop = true;
                // Waits up to one second for the loop to see the flag, which normally takes at
                // most one pass plus a 10 ms sleep, and aborts the thread after that; t is never
                // reset to null, so a later call joins a finished thread and returns at once.
                if (!t.Join(1000))
                    t.Abort();
            }
        }

        public void i_Stop()
        {
            t_Stop();

            if (o_Stop != null)
                o_Stop();
            if (o_Stopped != null)
                o_Stopped();
        }

        public event Action o_Start;
        public event Action o_Stop;

        public void i_Parse(Transaction ts)
        {
            try
            {
                if (ts != null && ts.Tag != null)
                {
                    // Command tags go to o_EnqF and every other tag type to o_EnqS; a null
                    // transaction or tag is dropped without an error.
                    if (ts.Tag.getTagType() == tagIdType.CommandTag)
                    {
                        if (o_EnqF != null)
                            o_EnqF(ts);
                    }
                    else
                    {
                        if (o_EnqS != null)
                            o_EnqS(ts);
                    }
                }
            }
            catch (Exception ex)
            {
                i_Error("ServerFrontEnd.Parse: " + ex.Message);
            }
        }

        public event Action<string> o_Parse;

        public void i_Unparse(string rs)
        {
            try
            {
                if (rs != null)
                {
                    // Appends CRLF, so a response "OK" is logged, sent as the bytes 'O','K',13,10
                    // and raised on o_ResponseText, all with the same terminator.
                    rs += "\r\n";

                    if (o_Message != null)
                        o_Message("->: " + rs);
                    if (o_EnqTx != null)
                        o_EnqTx(Encoding.ASCII.GetBytes(rs));
                    if (o_ResponseText != null)
                        o_ResponseText(rs);
                }
            }
            catch (Exception ex)
            {
                i_Error("ServerFrontEnd.Unparse: " + ex.Message);
            }
        }

        public event Action<Response> o_Unparse;

        public void i_DeqRx(byte[] data)
        {
            try
            {
                if (data != null)
                {
                    char[] ca = Encoding.ASCII.GetChars(data);
                    foreach (char c in ca)
                    {
                        switch (c)
                        {
                            // '\n' is ignored, so both CRLF and a bare CR end a line, but a bare
                            // LF never does; the bytes "A\r\nB" raise "A" and leave "B" buffered
                            // for the next call.
                            case '\n':
                                break;
                            case '\r':
                                if (o_Message != null)
                                    o_Message("<-: " + buffer + "\r\n");
                                if (o_Parse != null)
                                    o_Parse(buffer);
                                // An empty line such as a lone "\r" raises o_Parse with null,
                                // because the buffer is still null at that point.
                                buffer = null;
                                break;
                            default:
                                buffer += c;
                                break;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                i_Error("ServerFrontEnd.DeqRx: " + ex.Message);
            }
        }

        public void i_CommandText(string cmd)
        {
            try
            {
                if (cmd != null)
                {
                    // A command with no terminator gets a '\r' so it is parsed at once; text
                    // ending only in '\n' gets none, so "GoTo\n" leaves "GoTo" in buffer_cmd
                    // without raising it.
                    if (!(cmd.EndsWith("\r") | cmd.EndsWith("\n")))
                        cmd += '\r';
                    foreach (char c in cmd)
                    {
                        switch (c)
                        {
                            case '\n':
                                break;
                            case '\r':
                                if (o_Message != null)
                                    o_Message("<-: " + buffer_cmd + "\r\n");
                                if (o_Parse != null)
                                    o_Parse(buffer_cmd);
                                buffer_cmd = null;
                                break;
                            default:
                                buffer_cmd += c;
                                break;
                        }
                    }
                }
            }
            catch (Exception ex)
            {
                i_Error("ServerFrontEnd.CommandText: " + ex.Message);
            }
        }

        public void i_CommandXml(string scmd)
        {
            try
            {
                Command c;

                using (TextReader reader = new StringReader(scmd))
                {
                    // XML commands skip line assembly and o_Parse and go straight to i_Parse as a
                    // transaction.
                    c = (Command)cmdser.Deserialize(reader);
                }

                if (o_Message != null)
                    o_Message("<-: " + c.getCommandString() + "\r\n");

                i_Parse(new Transaction(c));
            }
            catch (Exception ex)
            {
                i_Error("ServerFrontEnd.CommandXml: " + ex.Message);
            }
        }

        public event Action o_DeqRx;
        public event Action<byte[]> o_EnqTx;

        public void i_DeqR(Response rs)
        {
            try
            {
                if (rs != null)
                {
                    // The response is serialized only while a handler is attached, so no XML is
                    // built when nothing listens.
                    if (o_ResponseXml != null)
                    {
                        String resxml;

                        StringBuilder sb = new StringBuilder();

                        using (TextWriter writer = new StringWriter(sb))
                        {
                            resser.Serialize(writer, rs);
                        }

                        resxml = sb.ToString();

                        o_ResponseXml(resxml);
                    }

                    if (o_Unparse != null)
                        o_Unparse(rs);
                }
            }
            catch (Exception ex)
            {
                i_Error("ServerFrontEnd.DeqR: " + ex.Message);
            }
        }

        public event Action o_DeqR;

        public event Action<Transaction> o_EnqS; // Standard Transaction
        public event Action<Transaction> o_EnqF; // Supplementary Transaction

        /// <summary>
        /// These forwarders raise the matching event with their argument unchanged and do nothing
        /// when no handler is attached.
        /// </summary>
        public void i_Status(string sts)
        {
            if (o_Status != null)
                o_Status(sts);
        }

        public void i_Error(string err)
        {
            if (o_Error != null)
                o_Error(err);
        }

        public void i_Message(string msg)
        {
            if (o_Message != null)
                o_Message(msg);
        }

        public void i_ActualPosition(double x, double y, double z)
        {
            if (o_ActualPosition != null)
                o_ActualPosition(x, y, z);
        }

        #endregion

        #region IServerFrontEnd Members

        public event Action o_Loaded;
        public event Action<string, string> o_Unloaded;
        public event Action o_Started;
        public event Action o_Stopped;
        public event Action<string> o_Error;
        public event Action<string> o_Status;
        public event Action<string> o_Message;
        public event Action<double, double, double> o_ActualPosition;
        public event Action<string> o_ResponseText;
        public event Action<string> o_ResponseXml;

        #endregion
    }
}
