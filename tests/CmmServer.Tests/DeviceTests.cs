/*
 * Exercises the server's device side and its command workers. A probe-head driver rotates a
 * simulated head over a TCP link, and its end-of-rotation event must fire once, on the reply to
 * the update command. The command manager and the tool worker must keep running after a subscriber
 * or a translation throws, replying in order. A ChangeTool on a three-axis head must send an
 * AlignTool carrying the head's own actual angles.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Threading;
using Vallerix.BrileLin.Driver;
using Vallerix.Cmm.Driver.Interface.v400;
using Vallerix.Cmm.Server.Devices;
using Vallerix.Cmm.Server.Devices.Interface;
using Vallerix.Cmm.Server.Interface;
using Vallerix.Cmm.Server.Ipp;
using Xunit;

// The server's probe head driver (066 WPC_PH) on the PH10 stand-in through the probe head link
// (069), and the I++ command manager's worker.
public class DeviceTests
{
    [Fact]
    public void ProbeHeadRotationEndsOnTheReplyToTheUpdateOnly()
    {
        using (var dev = new PH10Device.PH10Device(0))
        {
            // The head is pointed at the simulated device's port over Ethernet, and the edited
            // settings are written back through the property before connecting.
            var head = new ProbeHead(711);
            var s = head.CommunicationSetting;
            s.Connection.Type = 1;
            s.Connection.Ethernet.IP = "127.0.0.1";
            s.Connection.Ethernet.Port = dev.Port;
            head.CommunicationSetting = s;
            Assert.True(head.Connect());
            string last = null;
            var ends = new List<string>();
            var errors = new List<PH_ERROR>();
            var ph = new WPC_PH();
            ph.o_PHStatus += st => { };
            // Each end-of-rotation event records the command last sent and the error it reports.
            ph.o_PHEndRotation += e => { ends.Add(last); errors.Add(e); };
            // Every driver command goes to the head; a non-negative result from Send maps to RC_OK
            // and anything else to RC_ERROR.
            ph.o_PH_Send += (string c, ref string r) =>
            {
                last = c;
                return new tResponse { Code = head.Send(c, ref r) >= 0 ? RETURN_CODES.RC_OK : RETURN_CODES.RC_ERROR };
            };
            var target = new PH_POSITION { A = 45, B = -22.5 };
            Assert.Equal(RETURN_CODE.success, ph.i_Rotate(ref target));
            var pos = new PH_POSITION();
            Assert.Equal(RETURN_CODE.success, ph.i_GetActualPosition(ref pos));
            // The actual position read back equals the target of 45 and -22.5.
            Assert.Equal(new[] { 45.0, -22.5 }, new[] { pos.A, pos.B });
            ph.Dispose();
            head.Disconnect();
            // one end of rotation, on the head's answer to the update that moves it
            Assert.Equal(new[] { "U" }, ends);
            Assert.Equal(PH_ERROR.none, Assert.Single(errors));
        }
    }

    [Fact]
    public void CommandManagerRunsLaterCommandsAfterAStatusSubscriberThrows()
    {
        var m = new CommandManager();
        // This subscriber throws on every status the manager publishes.
        m.o_Status += r => { throw new InvalidOperationException(); };
        // The handler answers with a data line and then a completion.
        m.o_GetDMEVersion += (c, respond) =>
        {
            respond(new StringResponse(c.getTag().getTagNumber(), "1.0"));
            respond(new Response(c.getTag(), responseNameType.Complete));
        };
        m.i_Start();
        try
        {
            // A second command shows that the worker survived the exception raised during the
            // first.
            for (int tag = 1; tag <= 2; tag++)
            {
                // The state goes to ACK before Execute and to EXECUTING after it; the loop then
                // polls every 10 ms, for up to 2 s, until the worker marks the transaction
                // COMPLETE.
                var t = new Transaction(new GetDMEVersionCommand(tag)) { State = TransactionState.ACK };
                m.i_Execute(t);
                t.State = TransactionState.EXECUTING;
                var sw = Stopwatch.StartNew();
                while (t.State != TransactionState.COMPLETE && sw.ElapsedMilliseconds < 2000)
                    Thread.Sleep(10);
                Assert.Equal(TransactionState.COMPLETE, t.State);
            }
        }
        finally
        {
            // The worker is stopped in finally so its thread does not outlive a failed assertion.
            m.i_Stop();
        }
    }

    [Fact]
    public void ToolEndsASetToolWithAnErrorAndDoneWhenTranslatingItsDoneThrows()
    {
        var tool = new Vallerix.Cmm.Server.Ipp.Tool();
        // SetTool completes at once, and property events are ignored.
        tool.o_SetTool += (c, respond) => respond(new Response(c.getTag(), responseNameType.Complete));
        tool.o_Prop += (c, respond) => { };
        var replies = new List<responseNameType>();
        var done = new ManualResetEvent(false);
        tool.i_Start();
        try
        {
            // a SetTool without a tool: Acquire throws on its Done (the null tool's name)
            tool.i_SetTool(new SetToolCommand(5, "RefTool"), r =>
            {
                replies.Add(r.getResponseName());
                if (r.getResponseName() == responseNameType.Complete) done.Set();
            });
            Assert.True(done.WaitOne(2000));
            // The error must come before the completion, and there must be exactly these two
            // replies.
            Assert.Equal(new[] { responseNameType.Error, responseNameType.Complete }, replies.ToArray());
        }
        finally
        {
            tool.i_Stop();
        }
    }
    [Fact]
    public void ChangeToolAlignsAThreeAxisHeadToItsOwnBAndCAngles()
    {
        // Joint, head module and tool are built in that order, each naming the previous one.
        new Vallerix.Cmm.Server.Interface.Properties.Catalogue.Kjoint.Joint("JointABC", null);
        new Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Automatic.Indexable.ABC.Module("HeadABC", null, "JointABC");
        var tool = new Vallerix.Cmm.Server.Interface.Properties.Catalogue.Ktool.Base.Tool("ToolABC", null, "HeadABC");
        var head = (Vallerix.Cmm.Server.Interface.Properties.Catalogue.Khead.Automatic.Indexable.IKheadABC)((Vallerix.Cmm.Server.Interface.Properties.Catalogue.IKhead)tool.getHead()).Head;
        head.A.Max = head.B.Max = head.C.Max = 180;
        // These actual angles are the values the AlignTool must carry.
        head.A.Act = 10; head.B.Act = 20; head.C.Act = 30;
        var tc = new ToolChanger();
        AlignToolCommand align = null;
        var done = new ManualResetEvent(false);
        // GetTool returns the built tool, so the changer aligns that tool's head.
        tc.o_GetTool += (c, respond) => { respond(new ToolResponse(c.getTag().getTagNumber(), tool)); respond(new Response(c.getTag(), responseNameType.Complete)); };
        tc.o_AlignTool += (c, respond) => { align = (AlignToolCommand)c; respond(new Response(c.getTag(), responseNameType.Complete)); };
        tc.o_SetTool += (c, respond) => respond(new Response(c.getTag(), responseNameType.Complete));
        tc.i_Start();
        try
        {
            tc.i_Command(new ChangeToolCommand(6, "ToolABC"), r => { if (r.getResponseName() == responseNameType.Complete) done.Set(); });
            Assert.True(done.WaitOne(2000));
            // The command's alpha, beta and gamma equal the head's A, B and C actual angles.
            Assert.Equal(new[] { 10.0, 20, 30 }, new[] { align.getAlpha(), align.getBeta(), align.getGamma() });
        }
        finally
        {
            // The changer's worker is stopped whether or not the wait succeeded.
            tc.i_Stop();
        }
    }
}
