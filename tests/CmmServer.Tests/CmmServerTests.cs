/*
 * Starts a real server and talks to it as a TCP client, checking each command's reply lines by
 * their tag. Per tag, "&" is the acknowledgement, "%" completion, "#" data and "!" an error. The
 * tests cover the start and stop cycle with context saving, session, report and daemon commands,
 * tools and the catalogue, properties, controller pass-through and protocol errors. Two further
 * tests call ToolChanger and Catalogue directly with a null response delegate. Most tests start
 * the server and open a session before anything else.
 */
using System.IO;
using System.Linq;
using System.Net.Sockets;
using Xunit;

// The server program's jobs over I++ on 127.0.0.1, through COMServer as the window creates it
// (File > New/Open), on the shipped context folder with the OffLine controller.
public class CmmServerTests
{
    /// <summary>
    /// A command has completed when its first reply line is the acknowledgement, its last is the
    /// completion, and no error line for that tag comes between them.
    /// </summary>
    static void Done(System.Collections.Generic.List<string> r, string tag)
    {
        Assert.Equal(tag + " &", r.First());
        Assert.Equal(tag + " %", r.Last());
        Assert.DoesNotContain(r, l => l.StartsWith(tag + " !"));
    }

    static string Error(System.Collections.Generic.List<string> r)
    {
        // Substring(6) skips the five-character tag and its space. Single requires exactly one
        // error line and throws on none or several; the error text is returned without its tag.
        return r.Single(l => l.Substring(6).StartsWith("! Error(")).Substring(6);
    }

    /// <summary>A started server and a client in session.</summary>
    static IppClient Session(IppServer s)
    {
        // The server must be started before a client can connect.
        s.Srv.i_Server_Start();
        var c = s.Connect();
        // The session must be opened before other commands are accepted, as ProtocolErrors shows
        // for Home.
        Done(c.Send("00001 StartSession()"), "00001");
        return c;
    }

    [Fact]
    public void StartOpensPortStopClosesItAndContextIsSavedAndReloaded()
    {
        string dir;
        int port;
        bool started = false;
        using (var s = new IppServer())
        {
            dir = s.Dir;
            port = s.Port;
            s.Srv.o_Server_Started += () => started = true;
            s.Srv.i_Server_Start();
            using (var c = s.Connect())
                Done(c.Send("00001 StartSession()"), "00001");
            Assert.True(started);
            s.Srv.i_Server_Stop();
            // Once the server has stopped, its port refuses connections, so the TcpClient
            // constructor throws.
            Assert.Throws<SocketException>(() => new TcpClient("127.0.0.1", port));
            s.Srv.i_Server_Unload();
        }
        // The context files are on disk after unload and dispose.
        foreach (string f in new[] { "config.xml", "tcp.xml", "tools.xml", "toolchanger.xml" })
            Assert.True(File.Exists(Path.Combine(dir, f)), f);
        // tcp.xml stores the listening port as an <int> element.
        Assert.Contains("<int>" + port + "</int>", File.ReadAllText(Path.Combine(dir, "tcp.xml")));
        // a new instance on the same folder listens on the saved port again
        using (var s = new IppServer(dir))
        {
            s.Srv.i_Server_Start();
            using (var c = new IppClient(port))
                Done(c.Send("00001 StartSession()"), "00001");
        }
    }

    [Fact]
    public void StopWhileWaitingForAClientIsPrompt()
    {
        using (var s = new IppServer())
        {
            s.Srv.i_Server_Start();
            // The pause lets the server settle into waiting for a client before Stop is called.
            System.Threading.Thread.Sleep(500);
            var watch = System.Diagnostics.Stopwatch.StartNew();
            s.Srv.i_Server_Stop();
            // Stop must return within 5 s while no client is connected.
            Assert.True(watch.ElapsedMilliseconds < 5000, watch.ElapsedMilliseconds + " ms");
        }
    }

    [Fact]
    public void SessionCommands()
    {
        using (var s = new IppServer())
        {
            s.Srv.i_Server_Start();
            using (var c = s.Connect())
            {
                Done(c.Send("00001 StartSession()"), "00001");
                Assert.Contains("00002 # DMEVersion(\"1.4\")", c.Send("00002 GetDMEVersion()"));
                Assert.Contains(c.Send("00003 GetMachineClass()"), l => l.StartsWith("00003 # GetMachineClass(\"CartCMM"));
                // An event-tagged command is answered under its E tag.
                Assert.Contains("E0004 # ErrStatus(0)", c.Send("E0004 GetErrStatusE()"));
                var x = c.Send("00005 GetXtdErrStatus()");
                // A single GetXtdErrStatus answers with several data lines under one tag.
                Assert.Contains("00005 # IsHomed(0)", x);
                Assert.Contains("00005 # ErrStatus(0)", x);
                Done(c.Send("00006 ClearAllErrors()"), "00006");
                Done(c.Send("E0007 AbortE()"), "E0007");
                Done(c.Send("00008 EndSession()"), "00008");
            }
        }
    }

    [Fact]
    public void ReportAndDaemonCommandsAreAnswered()
    {
        using (var s = new IppServer())
        using (var c = Session(s))
        {
            Done(c.Send("00002 OnPtMeasReport(X(), Y(), Z(), IJK())"), "00002");
            Done(c.Send("00003 OnScanReport(X(), Y(), Z(), Q())"), "00003");
            Done(c.Send("E0004 OnMoveReportE(Time(1), X(), Y(), Z())"), "E0004");
            // StopDaemon names the tag of the move-report daemon started just before.
            Done(c.Send("00005 StopDaemon(E0004)"), "00005");
        }
    }

    [Fact]
    public void MotionReachesTheOffLineController()
    {
        using (var s = new IppServer())
        {
            s.Srv.i_Server_Start();
            using (var c = s.Connect())
            {
                Done(c.Send("00001 StartSession()"), "00001");
                // The offline controller starts unhomed at the origin; coordinates come back with
                // six decimals.
                Assert.Contains("00002 # IsHomed(0)", c.Send("00002 IsHomed()"));
                Assert.Contains("00003 # X(0.000000), Y(0.000000), Z(0.000000)", c.Send("00003 Get(X(), Y(), Z())"));
                // PtMeas goes tool -> mover -> controller; the OffLine controller runs no mode
                // program, so the driver's mode change times out and the method error comes back.
                Assert.StartsWith("! Error(3, 0511, \"ServerIpp.Server.WPCServerManager.", Error(c.Send("00004 PtMeas(X(10), Y(20), Z(-10))")));
            }
        }
    }

    [Fact]
    public void ToolsAndCatalogue()
    {
        using (var s = new IppServer())
        {
            s.Srv.i_Server_Start();
            using (var c = s.Connect())
            {
                Done(c.Send("00001 StartSession()"), "00001");
                var t = c.Send("00002 EnumTools()");
                // The context's catalogue already holds NoTool and RefTool.
                Assert.Contains("00002 # \"NoTool\"", t);
                Assert.Contains("00002 # \"RefTool\"", t);
                Done(c.Send("00003 FindTool(\"RefTool\")"), "00003");
                Assert.Contains("00004 # ChangeToolAction(Switch, X(0.000000), Y(0.000000), Z(0.000000))", c.Send("00004 GetChangeToolAction(\"RefTool\")"));
                Done(c.Send("00005 ChangeTool(\"RefTool\")"), "00005");
                Done(c.Send("00006 SetTool(\"RefTool\")"), "00006");
                Done(c.Send("00007 EnumJoints()"), "00007");
                Done(c.Send("00008 EnumModules()"), "00008");
                // T1 does not exist yet, so deleting it fails.
                Assert.Contains("tool does not exist in catalogue", Error(c.Send("00009 DeleteTool(\"T1\")")));
                // Create*: each word of a property path is a key (the parser's KeywordAt)
                Done(c.Send("00010 CreateJoint(Type(\"Kjoint.Joint\"), Name(\"J1\"))"), "00010");
                Done(c.Send("00011 CreateModule(Type(\"Kmodule.Module\"), Name(\"M1\"), Joints(\"J1\"))"), "00011");
                Done(c.Send("00012 CreateTool(Type(\"Ktool.Meas.Tool\"), Name(\"T1\"), Modules(\"M1\"))"), "00012");
                Assert.Contains("00013 # \"T1\"", c.Send("00013 EnumTools()"));
            }
        }
    }

    [Fact]
    public void SetToolMakesTheToolActive()
    {
        using (var s = new IppServer())
        using (var c = Session(s))
        {
            Done(c.Send("00002 SetTool(\"RefTool\")"), "00002");
            Assert.Contains("00003 # Tool.Name(\"RefTool\")", c.Send("00003 GetProp(Tool.Name())"));
        }
    }

    [Fact]
    public void AlignToolReachesTheServerManager()
    {
        // no probe head in the context: nothing to align, the command completes
        using (var s = new IppServer())
        using (var c = Session(s))
            Done(c.Send("00002 AlignTool(0, 0, 1, 0)"), "00002");
    }

    [Fact]
    public void Properties()
    {
        using (var s = new IppServer())
        {
            s.Srv.i_Server_Start();
            using (var c = s.Connect())
            {
                Done(c.Send("00001 StartSession()"), "00001");
                // Tags need not rise, since 00005 comes before 00002. RefTool is made current so
                // that Tool.* resolves to a tool with parameters.
                Done(c.Send("00005 ChangeTool(\"RefTool\")"), "00005");
                Assert.Contains(c.Send("00002 EnumAllProp(Tool())"), l => l.StartsWith("00002 # \"Tool.PtMeasPar.Speed"));
                Assert.Contains("00003 # \"Tool.PtMeasPar.Retract\", \"Number\"", c.Send("00003 EnumProp(Tool.PtMeasPar())"));
                Assert.Contains("00004 # Tool.PtMeasPar.Speed(100.000000)", c.Send("00004 GetProp(Tool.PtMeasPar.Speed())"));
                Done(c.Send("00006 SetProp(Tool.PtMeasPar.Speed(20))"), "00006");
                Assert.Contains("00007 # Tool.PtMeasPar.Speed(20.000000)", c.Send("00007 GetProp(Tool.PtMeasPar.Speed())"));
                // A SetProp without a value is rejected with an error.
                Assert.StartsWith("! Error(3, 0509,", Error(c.Send("00008 SetProp(Tool.PtMeasPar.Speed())")));
            }
        }
    }

    [Fact]
    public void PropertyCommandsTakeANullResponseDelegateAsTheOtherPathsDo()
    {
        // The test passes if neither call throws with a null response delegate.
        new Vallerix.Cmm.Server.Ipp.ToolChanger().i_Command(new Vallerix.Cmm.Server.Interface.GetPropCommand(2), null);
        new Vallerix.Cmm.Server.Ipp.Catalogue().i_Command(new Vallerix.Cmm.Server.Interface.GetPropCommand(3), null);
    }

    [Fact]
    public void GetPropEReadsAsGetPropUnderItsEventTag()
    {
        using (var s = new IppServer())
        using (var c = Session(s))
        {
            // as GetProp: the undefined tool has no GoToPar (its error comes back under the E tag), RefTool has
            Assert.StartsWith("! Error(9, 8001,", Error(c.Send("E0002 GetPropE(Tool.GoToPar.Speed())")));
            Done(c.Send("00003 ChangeTool(\"RefTool\")"), "00003");
            // RefTool's GoToPar speed reads 300.
            Assert.Contains("E0004 # Tool.GoToPar.Speed(300.000000)", c.Send("E0004 GetPropE(Tool.GoToPar.Speed())"));
        }
    }

    [Fact]
    public void ControllerPassThrough()
    {
        using (var s = new IppServer())
        {
            s.Srv.i_Server_Start();
            using (var c = s.Connect())
            {
                Done(c.Send("00001 StartSession()"), "00001");
                // each reaches the OffLine controller: a value set by one is read back by the query
                Done(c.Send("00002 ControllerSendAssignment(P101(7))"), "00002");
                Assert.Contains("00003 # 7.000000", c.Send("00003 ControllerSendQuery(P101())"));
                Done(c.Send("00004 ControllerSend(P101=5)"), "00004");
                Assert.Contains("00005 # 5.000000", c.Send("00005 ControllerSendQuery(P101())"));
                // A quoted string argument to ControllerSend is rejected.
                Assert.StartsWith("! Error(3, 0502,", Error(c.Send("00006 ControllerSend(\"P101=5\")")));
            }
        }
    }

    [Fact]
    public void ControllerSendTakesDecimalValues()
    {
        using (var s = new IppServer())
        using (var c = Session(s))
        {
            // A value with a fraction, 12.5, passes through and reads back as 12.500000.
            Done(c.Send("00002 ControllerSend(P175=12.5)"), "00002");
            Assert.Contains("00003 # 12.500000", c.Send("00003 ControllerSendQuery(P175())"));
        }
    }

    [Fact]
    public void ProtocolErrors()
    {
        using (var s = new IppServer())
        {
            s.Srv.i_Server_Start();
            using (var c = s.Connect())
            {
                // Home before StartSession is refused.
                Assert.StartsWith("! Error(3, 0508,", Error(c.Send("00001 Home()")));
                // An unknown command name gets its own error.
                Assert.StartsWith("! Error(3, 0507,", Error(c.Send("00002 FooBar()")));
                // GoTo with an argument outside its form is rejected.
                Assert.StartsWith("! Error(3, 0502,", Error(c.Send("00003 GoTo(Q(1))")));
                // An E-suffixed command sent under a plain numeric tag is an error.
                Assert.StartsWith("! Error(2, 0001,", Error(c.Send("00004 GetErrStatusE()")));
            }
        }
    }
}
