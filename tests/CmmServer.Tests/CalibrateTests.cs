using System;
using System.IO;
using System.Linq;
using System.Xml.Linq;
using Xunit;

// Calibrate over I++ on the controller stand-in (context-ethernet): the trigger calibration's
// touches reach the sphere fit (SphereBestFit beside the server).
public class CalibrateTests
{
    [Fact]
    public void CalibrateAfterHomeFitsTheSphereWhenTheToolHasAProbeDirection()
    {
        using (var controller = new PmacController.PmacController(0))
        {
            // the server writes its tool catalogue (with the built-in tools a session lists) into
            // the context as tools.xml; RefTool is given the probe direction (0, 0, -1) there as
            // its Alignment.Primary
            string dir;
            int port;
            using (var s = new IppServer(null, "context-ethernet", controller.Port))
            {
                dir = s.Dir;
                port = s.Port;
                s.Srv.i_Server_Start();
                using (var c = s.Connect())
                {
                    c.Send("00001 StartSession()");
                    c.Send("00002 EnumTools()");
                }
                s.Srv.i_Server_Unload();
            }
            string toolsFile = Path.Combine(dir, "tools.xml");
            XDocument tools = XDocument.Parse(File.ReadAllText(toolsFile));
            XElement refTool = tools.Descendants("Tool").Single(t => t.Element("Name").Value == "RefTool");
            refTool.Element("Alignment").Element("Primary").Descendants("double").Last().Value = "-1";
            File.WriteAllText(toolsFile, tools.ToString());
            using (var s = new IppServer(dir))
            {
                s.Srv.i_Server_Start();
                using (var c = new IppClient(port))
                {
                    Assert.Equal("00001 %", c.Send("00001 StartSession()").Last());
                    Assert.Equal(2, c.Send("00002 ClearAllErrors()").Count);
                    Assert.Equal(2, c.Send("00003 EnableUser()").Count);
                    System.Threading.Thread.Sleep(500);
                    Assert.Equal("00004 %", c.Send("00004 Home()").Last());
                    Assert.Equal(2, c.Send("00005 GoTo(X(100), Y(100), Z(-50))").Count);
                    // the session's tool has no probe direction: the four touches coincide and
                    // the fit finds no sphere
                    Assert.Contains("00006 ! Error(3, 8006, \"ServerIpp.Server.WPCServerManager.Calibrate\", \"Error during calibration\")",
                        c.Send("00006 Calibrate(Sphere.Diameter(25))"));
                    Assert.Equal(2, c.Send("00007 SetTool(\"RefTool\")").Count);
                    Assert.Equal(2, c.Send("00008 GoTo(X(100), Y(100), Z(-50))").Count);
                    Assert.Contains("00009 # Sigma(0.000000), Sphere.Center(100.000000, 100.000000, -61.083333)",
                        c.Send("00009 Calibrate(Sphere.Diameter(25))"));
                }
            }
        }
    }

    // The calibration server's loop hands compensated points to its subscriber by tag: an
    // exception in one pass does not end it for the points queued after.
    [Fact]
    public void CompensationGoesOnAfterASubscriberThrows()
    {
        var cal = new Vallerix.Cmm.Server.Calibration.Calibration();
        var answered = new System.Collections.Concurrent.BlockingCollection<int>();
        cal.o_Merged += (tag, ret, pts) => { };
        cal.o_CompensatedPoints += (tag, ret, pts) => { if (tag == 1) throw new InvalidOperationException(); answered.Add(tag); };
        cal.i_Start();
        try
        {
            cal.i_CompensatePoints(1, new Vallerix.Cmm.Driver.Interface.v400.tProbePoint[1], true);
            cal.i_CompensatePoints(2, new Vallerix.Cmm.Driver.Interface.v400.tProbePoint[1], true);
            Assert.True(answered.TryTake(out int tag, 3000));
            Assert.Equal(2, tag);
        }
        finally
        {
            cal.i_Stop();
        }
    }
}
