using System;
using System.Linq;
using Xunit;

// The CMM server's motion over I++ on 127.0.0.1, on a copy of the context folder set to the
// Ethernet link (053_VallerixCmmServer/context-ethernet), with the controller stand-in
// (stubs/PmacController) behind the socket library stand-in on a free port.
public class ControllerMotionTests
{
    [Fact]
    public void HomeMoveAndProbeOnTheControllerStandIn()
    {
        using (var controller = new PmacController.PmacController(0))
        {
            using (var s = new IppServer(null, "context-ethernet", controller.Port))
            {
                s.Srv.i_Server_Start();
                using (var c = s.Connect())
                {
                    Assert.Equal("00001 %", c.Send("00001 StartSession()").Last());
                    // the controller runs no move before its axes are homed; the server reports it
                    Assert.Contains("00002 ! Error(3, 2500, \"ServerIpp.Server.WPCServerManager.GoTo\"", c.Send("00002 GoTo(X(10), Y(20), Z(-10))")[1]);
                    Assert.Equal(2, c.Send("00003 ClearAllErrors()").Count);
                    Assert.Equal(2, c.Send("00004 EnableUser()").Count);
                    // the new mode clears the controller's error; Home waits for the server's
                    // status poll (75 ms) to see that
                    System.Threading.Thread.Sleep(500);
                    Assert.Equal(2, c.Send("00005 Home()").Count);
                    Assert.Contains("00006 # IsHomed(1)", c.Send("00006 IsHomed()"));
                    Assert.Equal(2, c.Send("00007 DisableUser()").Count);
                    Assert.Contains("00008 # IsUserEnabled(0)", c.Send("00008 IsUserEnabled()"));
                    Assert.Equal(2, c.Send("00009 GoTo(X(10), Y(20), Z(-10))").Count);
                    Assert.Contains("00010 # X(10.000000), Y(20.000000), Z(-10.000000)", c.Send("00010 Get(X(), Y(), Z())"));
                    // the probing move ends in a touch at the point it aims at
                    Assert.Contains("00011 # IJK(-1.000000000,0.000000000,0.000000000), X(30.000000), Y(20.000000), Z(-10.000000)",
                        c.Send("00011 PtMeas(X(30), Y(20), Z(-10))"));
                    // homing again takes its time, as the first one: the axes lose their reference
                    // until they have found it, and the server sees the homing end
                    Assert.Equal(2, c.Send("00012 Home()").Count);
                    Assert.Contains("00013 # X(0.000000), Y(0.000000), Z(0.000000)", c.Send("00013 Get(X(), Y(), Z())"));
                    Assert.Equal(2, c.Send("00014 EndSession()").Count);
                    // and in a new session, on the homed machine
                    Assert.Equal("00015 %", c.Send("00015 StartSession()").Last());
                    Assert.Equal(2, c.Send("00016 Home()").Count);
                    Assert.Contains("00017 # IsHomed(1)", c.Send("00017 IsHomed()"));
                }
            }
        }
    }
}
