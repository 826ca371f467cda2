/*
 * Builds one ServerFrontEnd, CommandParser, Executor and Server plus six Q instances in the
 * constructor, and joins them only by event subscriptions: each o_ event of one object feeds an i_
 * method of another, or an Enqueue or i_Dequeue of a Q. A host drives the whole set only through
 * this class. Its public i_ methods trace the call and pass it to sfe, and sfe's o_ events come
 * back through private sfe_o_ relays that trace and raise the public events of the same name. Raw
 * bytes enter through i_Rx into rxQ and leave from txQ when the host calls i_DeqTx and listens on
 * o_Tx. Several events have more than one subscriber, so the order of the += lines decides which
 * component hears a call first.
 */
using System;

namespace Vallerix.Cmm.Server.Ipp
{
    public partial class ServerIpp : IServerIpp
    {
        // member object
        private IServerFrontEnd sfe;

        private ICommandParser cp;

        private IExecutor e;
        private IServer s;

        /// <summary>
        /// Byte arrays from the host go into rxQ through i_Rx, and sfe pulls them via o_DeqRx; txQ
        /// is filled by sfe.o_EnqTx and is emptied only when the host calls i_DeqTx.
        /// </summary>
        private Vallerix.Cmm.Server.Interface.Q<byte[]> rxQ;
        private Vallerix.Cmm.Server.Interface.Q<byte[]> txQ;

        /// <summary>
        /// Transactions that sfe hands over with o_EnqS and o_EnqF land here, and e takes them back
        /// out through o_DeqS and o_DeqF.
        /// </summary>
        private Vallerix.Cmm.Server.Interface.Q<Vallerix.Cmm.Server.Interface.Transaction> sQ;
        private Vallerix.Cmm.Server.Interface.Q<Vallerix.Cmm.Server.Interface.Transaction> fQ;

        /// <summary>
        /// rQ carries Responses from e (o_EnqR) back to sfe (o_DeqR); eQ carries Responses from s
        /// (o_EnqE) to e (o_DeqE).
        /// </summary>
        private Vallerix.Cmm.Server.Interface.Q<Vallerix.Cmm.Server.Interface.Response> rQ;
        private Vallerix.Cmm.Server.Interface.Q<Vallerix.Cmm.Server.Interface.Response> eQ;


        // constructor
        public ServerIpp()
        {
            // source is static, so this replaces the assembly name it was initialised with and
            // applies to every instance; for this class it gives
            // "Vallerix.Cmm.Server.Ipp.ServerIpp".
            source = this.GetType().Namespace + "." + this.GetType().Name;

            sfe = new ServerFrontEnd();

            cp = new CommandParser();

            e = new Executor();
            s = new Server();

            rxQ = new Interface.Q<byte[]>();
            txQ = new Interface.Q<byte[]>();

            sQ = new Vallerix.Cmm.Server.Interface.Q<Vallerix.Cmm.Server.Interface.Transaction>();
            fQ = new Vallerix.Cmm.Server.Interface.Q<Interface.Transaction>();

            rQ = new Interface.Q<Interface.Response>();
            eQ = new Interface.Q<Interface.Response>();

            // SERVER FRONT END
            // out
            sfe.o_DeqR += rQ.i_Dequeue;
            // The matching o_Dequeue events of rQ and rxQ are wired further down to sfe.i_DeqR and
            // sfe.i_DeqRx, which closes the loop back into sfe.
            sfe.o_DeqRx += rxQ.i_Dequeue;

            sfe.o_EnqF += fQ.Enqueue;
            sfe.o_EnqS += sQ.Enqueue;
            sfe.o_EnqTx += txQ.Enqueue;

            sfe.o_Parse += cp.i_Parse;
            sfe.o_Unparse += cp.i_Unparse;

            // Multicast handlers run in subscription order, so a load reaches e, then s, then cp,
            // and only after them sfe_o_Load (added below), which tells the host.
            sfe.o_Load += e.i_Load;
            sfe.o_Load += s.i_Load;
            sfe.o_Load += cp.i_Load;

            // Unload keeps the same order as load: e, s, cp, and sfe_o_Unload last because it is
            // subscribed after them.
            sfe.o_Unload += e.i_Unload;
            sfe.o_Unload += s.i_Unload;
            sfe.o_Unload += cp.i_Unload;

            // sfe_o_Start is subscribed first, so the host's o_Start handlers run before e and s
            // receive the start; stop follows the same order.
            sfe.o_Start += sfe_o_Start;
            sfe.o_Start += e.i_Start;
            sfe.o_Start += s.i_Start;

            sfe.o_Stop += sfe_o_Stop;
            sfe.o_Stop += e.i_Stop;
            sfe.o_Stop += s.i_Stop;

            sfe.o_Started += sfe_o_Started;
            sfe.o_Stopped += sfe_o_Stopped;

            sfe.o_Error += sfe_o_Error;
            sfe.o_Status += sfe_o_Status;

            sfe.o_Message += sfe_o_Message;
            sfe.o_ActualPosition += sfe_o_ActualPosition;
            sfe.o_ResponseText += sfe_o_ResponseText;
            sfe.o_Load += sfe_o_Load;

            sfe.o_Unload += sfe_o_Unload;

            sfe.o_Loaded += sfe_o_Loaded;
            sfe.o_Unloaded += sfe_o_Unloaded;

            // COMMAND PARSER
            // out
            cp.o_Parse += sfe.i_Parse;
            // cp sends its results back into sfe; cp, e and s all report errors and unloads to the
            // same sfe.i_Error and sfe.i_Unloaded inputs, so those reports all meet in sfe.
            cp.o_Unparse += sfe.i_Unparse;

            cp.o_Error += sfe.i_Error;

            cp.o_Unloaded += sfe.i_Unloaded;

            // EXECUTOR
            // out
            e.o_Execute += s.i_Execute;

            e.o_DeqE += eQ.i_Dequeue;
            e.o_DeqF += fQ.i_Dequeue;
            e.o_DeqS += sQ.i_Dequeue;

            e.o_EnqR += rQ.Enqueue;

            e.o_Error += sfe.i_Error;

            e.o_Unloaded += sfe.i_Unloaded;

            // SERVER
            // out
            s.o_EnqE += eQ.Enqueue;

            // Together with e.o_Execute to s.i_Execute above, this links e and s in both
            // directions, so each can call the other's i_Execute.
            s.o_Execute += e.i_Execute;

            s.o_Error += sfe.i_Error;
            // Positions from s enter sfe here, through the same input that the public
            // i_ActualPosition method uses.
            s.o_ActualPosition += sfe.i_ActualPosition;

            s.o_Unloaded += sfe.i_Unloaded;

            // Q
            // Dequeue rx
            rxQ.o_Dequeue += sfe.i_DeqRx;

            // Dequeue tx
            txQ.o_Dequeue += txQ_o_Dequeue;

            // Dequeue S
            sQ.o_Dequeue += e.i_DeqS;

            // Dequeue F
            fQ.o_Dequeue += e.i_DeqF;

            // Dequeue R
            rQ.o_Dequeue += sfe.i_DeqR;

            // Dequeue E
            eQ.o_Dequeue += e.i_DeqE;

            // WPCs
            s.o_WpcStart += s_o_WpcStart;
            // Each WPC request from s is answered by an s_o_Wpc handler of this class, which
            // passes it to the host through the public o_Wpc event of the same name.
            s.o_WpcStop += s_o_WpcStop;
            s.o_WpcAbort += s_o_WpcAbort;
            s.o_WpcEndSession += s_o_WpcEndSession;
            s.o_WpcGoTo += s_o_WpcGoTo;
            s.o_WpcHome += s_o_WpcHome;
            s.o_WpcPtMeas += s_o_WpcPtMeas;
            s.o_WpcSetMode += s_o_WpcSetMode;
            s.o_WpcStartSession += s_o_WpcStartSession;
            s.o_WpcCalibrate += s_o_WpcCalibrate;
            s.o_WpcQualify += s_o_WpcQualify;
            s.o_WpcAlignTool += s_o_WpcAlignTool;
            s.o_WpcSetTool += s_o_WpcSetTool;
            s.o_WpcGetProp += s_o_WpcGetProp;
            s.o_WpcEnumAllProp += s_o_WpcEnumAllProp;
            s.o_WpcEnumProp += s_o_WpcEnumProp;
            s.o_WpcSetProp += s_o_WpcSetProp;
            s.o_WpcControllerSend += s_o_WpcControllerSend;

        }


        private void sfe_o_Started()
        {
            // With no subscriber the relay neither traces nor raises anything; the "->" prefix
            // marks calls leaving this class, while "<-" marks calls coming in through the i_
            // methods.
            if (o_Started != null)
            {
               Vallerix.Diagnostics.Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, 0, "->o_Started()");

                o_Started();    // Please don't do remote procedure calls in events.
                                // Just cascade them.

            }
        }

        private void sfe_o_Stopped()
        {
            if (o_Stopped != null)
            {
               Vallerix.Diagnostics.Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, 0, "->o_Stopped()");

               o_Stopped();    // Please don't do remote procedure calls in events.
            }
        }

        private void sfe_o_Start()
        {
            if (o_Start != null)
            {
               Vallerix.Diagnostics.Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, 0, "->o_Start()");

               o_Start();    // Please don't do remote procedure calls in events.
            }
        }

        private void sfe_o_Stop()
        {
            if (o_Stop != null)
            {
               Vallerix.Diagnostics.Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, 0, "->o_Stop()");

               o_Stop();    // Please don't do remote procedure calls in events.
            }
        }

        private void sfe_o_Status(string sts)
        {
            if (o_Status != null)
            {
               // String concatenation turns a null sts into empty text, so "->o_Status()" is
               // logged, while null is still passed on unchanged.
               Vallerix.Diagnostics.Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, 0, "->o_Status(" + sts + ")");

               o_Status(sts);    // Please don't do remote procedure calls in events.
            }
        }

        private void sfe_o_Error(string err)
        {
            if (o_Error != null)
            {
               Vallerix.Diagnostics.Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, 0, "->o_Error(" + err + ")");

               o_Error(err);    // Please don't do remote procedure calls in events.
            }
        }

        private void sfe_o_Message(string msg)
        {
            if (o_Message != null)
            {
               Vallerix.Diagnostics.Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, 0, "->o_Message(" + msg + ")");

               o_Message(msg);    // Please don't do remote procedure calls in events.
            }
        }

        private void sfe_o_ActualPosition(double x, double y, double z)
        {
            if (o_ActualPosition != null)
            {
               // Concatenating doubles uses the current culture, so with a decimal comma x = 1.5
               // is logged as "1,5" inside the comma-separated list; the values passed on are
               // unaffected.
               Vallerix.Diagnostics.Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, 0, "->o_ActualPosition(" + x + ", " + y + ", " + z + ")");

               o_ActualPosition(x, y, z);    // Please don't do remote procedure calls in events.
            }
        }

        private void sfe_o_ResponseText(string res)
        {
            if (o_ResponseText != null)
            {
               Vallerix.Diagnostics.Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, 0, "->o_ResponseText(" + res + ")");

               o_ResponseText(res);    // Please don't do remote procedure calls in events.
            }
        }

        private void sfe_o_ResponseXml(string sres)
        {
            if (o_ResponseXml != null)
            {
               Vallerix.Diagnostics.Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, 0, "->o_ResponseXml(" + sres + ")");

               o_ResponseXml(sres);    // Please don't do remote procedure calls in events.
            }
        }

        private void sfe_o_Loaded()
        {
            if (o_Loaded != null)
            {
               Vallerix.Diagnostics.Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, 0, "->o_Loaded()");

               o_Loaded();    // Please don't do remote procedure calls in events.
            }
        }

        private void sfe_o_Unloaded(string name, string context)
        {
            if (o_Unloaded != null)
            {
               Vallerix.Diagnostics.Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, 0, "->o_Unloaded(" + name + ", " + context + ")");

               o_Unloaded(name, context);    // Please don't do remote procedure calls in events.
            }
        }

        /// <summary>
        /// Runs on the finalizer thread when the object is collected and sends a stop through sfe
        /// just as a host call to i_Stop would, trace line included.
        /// </summary>
        ~ServerIpp()
        {
            i_Stop();
        }

        public void i_Load(string context)
        {
           Vallerix.Diagnostics.Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, 0, "<-i_Load(" + context + ")");

           // e, s and cp are loaded only if sfe raises o_Load, which the constructor subscribed
           // them to; this method only passes the context to sfe.
           sfe.i_Load(context);
        }

        public void i_Unload()
        {
           Vallerix.Diagnostics.Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, 0, "<-i_Unload()");

           sfe.i_Unload();
        }

        private void sfe_o_Load(string context)
        {
            if (o_Load != null)
            {
               Vallerix.Diagnostics.Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, 0, "->o_Load(" + context + ")");

               o_Load(context);    // Please don't do remote procedure calls in events.
            }
        }

        private void sfe_o_Unload()
        {
            if (o_Unload != null)
            {
               Vallerix.Diagnostics.Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, 0, "->o_Unload()");

               o_Unload();    // Please don't do remote procedure calls in events.
            }
        }

        public void i_Start()
        {
           Vallerix.Diagnostics.Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, 0, "<-i_Start()");

           sfe.i_Start();
        }

        public void i_Stop()
        {
           Vallerix.Diagnostics.Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, 0, "<-i_Stop()");

           sfe.i_Stop();
        }

        public void i_CommandText(string cmd)
        {
           Vallerix.Diagnostics.Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, 0, "<-i_CommandText(" + cmd + ")");

           sfe.i_CommandText(cmd);
        }

        public void i_CommandXml(string scmd)
        {
           Vallerix.Diagnostics.Trace.TraceEvent(source, version, System.Diagnostics.TraceEventType.Verbose, 0, "<-i_CommandXml(" + scmd + ")");
        }

        /// <summary>
        /// Each public event below is raised only from its matching sfe_o_ relay, after a null
        /// check.
        /// </summary>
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

        /// <summary>
        /// These four pass the load, unload, start and stop commands outward, raised from
        /// sfe_o_Load, sfe_o_Unload, sfe_o_Start and sfe_o_Stop.
        /// </summary>
        public event Action<string> o_Load;

        public event Action o_Unload;

        public event Action o_Start;

        public event Action o_Stop;

        /// <summary>
        /// The static initialiser runs before any constructor, which then overwrites source;
        /// version keeps the executing assembly's version, since nothing shown reassigns it.
        /// </summary>
        private static string source = System.Reflection.Assembly.GetExecutingAssembly().GetName().Name;
        private static string version = System.Reflection.Assembly.GetExecutingAssembly().GetName().Version.ToString();


        public void i_Rx(byte[] data)
        {
            // Only enqueues; sfe gets the bytes later, through its o_DeqRx call and the
            // rxQ.o_Dequeue to sfe.i_DeqRx wiring.
            rxQ.Enqueue(data);
        }

        public event Action<byte[]> o_Tx;

        /// <summary>
        /// A pull driven by the host: what txQ delivers through its o_Dequeue event reaches the
        /// host via txQ_o_Dequeue and o_Tx, not as a return value.
        /// </summary>
        public void i_DeqTx()
        {
            txQ.i_Dequeue();
        }

        private void txQ_o_Dequeue(byte[] obj)
        {
            // Without an o_Tx subscriber the byte array is passed nowhere.
            if (o_Tx != null)
            {
                o_Tx(obj);
            }
        }

        /// <summary>
        /// These inbound reports go straight into sfe with no trace line, unlike the lifecycle
        /// methods above.
        /// </summary>
        public void i_Error(string err)
        {
            sfe.i_Error(err);
        }

        public void i_Status(string sts)
        {
            sfe.i_Status(sts);
        }

        public void i_Unloaded(string name, string context)
        {
            sfe.i_Unloaded(name, context);
        }

        public void i_Unload(string name, string context)
        {
            // Routed to sfe.i_Unloaded, so this acts the same as i_Unloaded given the same
            // arguments.
            sfe.i_Unloaded(name, context);
        }

        public void i_Message(string msg)
        {
            sfe.i_Message(msg);
        }

        public void i_ActualPosition(double x, double y, double z)
        {
            sfe.i_ActualPosition(x, y, z);
        }

        public void i_Started()
        {
            // Skips sfe: the trace line and o_Started come straight from the relay, just as when
            // sfe itself raises o_Started.
            sfe_o_Started();
        }

        public void i_Stopped()
        {
            sfe_o_Stopped();
        }



    }
}
