using System;
using Xunit;
public class ProbeTmp
{
    [Fact]
    public void Probe()
    {
        using (var s = new IppServer())
        {
            s.Srv.i_Server_Start();
            using (var c = s.Connect())
            {
                foreach (var l in new[] {
                    "00001 StartSession()",
                    "00002 ChangeTool(\"RefTool\")",
                    "00003 SetProp(Tool.PtMeasPar.Speed(20))",
                    "00004 GetProp(Tool.PtMeasPar.Speed())",
                    "00005 CreateJoint(Type(\"Kjoint.Joint\"), Name(\"J1\"))",
                    "00006 EnumJoints()", "00016 EnumModules()",
                    "00007 CreateModule(Type(\"Kmodule.Module\"), Name(\"M1\"), Joints(\"J1\"))",
                    "00008 CreateTool(Type(\"Ktool.Meas.Tool\"), Name(\"T1\"), Modules(\"M1\"))",
                    "00009 EnumTools()",
                    "00010 ControllerSendQuery(P100)",
                    "00011 ControllerSendQuery(\"P100\")",
                    "E0012 GetPropE(Tool.PtMeasPar.Speed())",
                    "00013 AlignTool(1,0,0,0)",
                })
                    Console.WriteLine(l + "\n   -> " + string.Join("\n   -> ", c.Send(l)));
            }
        }
    }
}
