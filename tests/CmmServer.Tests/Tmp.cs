using Xunit;
using Xunit.Abstractions;
public class Tmp
{
    ITestOutputHelper o; public Tmp(ITestOutputHelper o) { this.o = o; }
    [Fact]
    public void Run()
    {
        using (var s = new IppServer())
        {
            s.Srv.i_Server_Start();
            using (var c = s.Connect())
            {
                foreach (var l in System.IO.File.ReadAllLines("/tmp/cmm/cmds.txt"))
                {
                    o.WriteLine(">> " + l);
                    try { o.WriteLine("<< " + string.Join(" | ", c.Send(l))); } catch (System.Exception e) { o.WriteLine("!! " + e.Message); }
                }
            }
        }
    }
}
