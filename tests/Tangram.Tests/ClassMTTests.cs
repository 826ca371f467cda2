/*
 * ClassDMISMgr writes DMIS measuring programs from templates for ISO 10360 test settings. The
 * tests read the written files back to check parameter assignments, which template was chosen and
 * which settings are refused. A further test feeds events through TangramEvents_SinkHelper into a
 * CMT, and the last reads a tool from a missing file. NewManager sets forward-slash template and
 * program folders and creates the Programs folder under AssemblyDirectory, which is where the
 * tests look for output. The event test depends on call order: the end-of-program error code stays
 * until an execution-started event clears it.
 */
using System.Collections.Generic;
using System.IO;
using System.Linq;
using ClassMT;
using MT;
using Tangram;
using Xunit;

public class ClassMTTests
{
    private static ClassDMISMgr NewManager(out string programs)
    {
        // The defaults are Windows paths below the assembly folder; the same folders with '/'.
        var mgr = new ClassDMISMgr { TemplatesDirPath = "/Templates/", ProgramsDirPath = "/Programs/" };
        // The tests read the written programs from this folder.
        programs = Path.Combine(mgr.AssemblyDirectory(), "Programs");
        Directory.CreateDirectory(programs);
        return mgr;
    }

    [Fact]
    public void LengthTestProgramIsWrittenFromItsTemplate()
    {
        var mgr = NewManager(out string programs);
        // A coefficient of 1.15E-05 is written as 0.0000115, in plain decimals rather than
        // exponent form.
        var test = new ISO10360_2 { NRepetitions = 3, ToolName = "T1", ProgramMessage = "Place gauge", TermalExpCoeff = 1.15E-05 };
        test.UniDirLengths.AddRange(new[] { 100.0, 500.5 });
        test.Orientation.PrimaryDir = new Direction3D { I = 1 };

        Assert.Equal(MTResults.ok, mgr.CreateDMISProgram(test, "len.dmi"));

        string[] lines = File.ReadAllLines(Path.Combine(programs, "len.dmi"));
        Assert.Equal("DMISMN/'ISO 10360-2 length measuring test',05.0", lines[0]);
        Assert.Equal("$$ Start program parameters assignment", lines[2]);
        // Two one-way lengths give T_N_LEN_UNI=ASSIGN/2, then entries indexed from 1, with 100.0
        // written as 100. No two-way lengths give a count of 0, and direction I=1 gives 1, 0, 0.
        Assert.Equal(new[] { "T_N_LEN_UNI=ASSIGN/2", "T_LEN_UNI[1]=ASSIGN/100", "T_LEN_UNI[2]=ASSIGN/500.5", "T_N_LEN_BI=ASSIGN/0",
            "T_DIRECTION[1]=ASSIGN/1", "T_DIRECTION[2]=ASSIGN/0", "T_DIRECTION[3]=ASSIGN/0", "T_N_REPETITION=ASSIGN/3" }, lines.Skip(4).Take(8));
        Assert.Contains("T_USE2AXIS=ASSIGN/.FALSE.", lines);
        Assert.Contains("T_TOOLNAME=ASSIGN/'T1'", lines);
        Assert.Contains("T_TMPEXP=ASSIGN/0.0000115", lines);
        // Every program ends with these three lines.
        Assert.Equal(new[] { "$$ End program parameters assignment", "TEXT/OPER,T_FIRSTMSG", "ENDFIL" }, lines.Skip(lines.Length - 3));
    }

    [Fact]
    public void TemplateChoiceAndValuesFollowTheTestSettings()
    {
        var mgr = NewManager(out string programs);
        // A side step gauge taking all points first selects another template. It writes the side
        // offset and no T_LEN_UNI even though a length is given.
        var side = new ISO10360_2 { NRepetitions = 1, SideStepGauge = true, SideTakeAllFirst = true, SideOffset = 2, ToolName = "T1", ProgramMessage = "" };
        side.UniDirLengths.Add(10);
        Assert.Equal(MTResults.ok, mgr.CreateDMISProgram(side, "side.dmi"));
        string text = File.ReadAllText(Path.Combine(programs, "side.dmi"));
        Assert.Contains("all first", text);
        Assert.Contains("T_SIDEOFFSET=ASSIGN/2\r\n", text);
        Assert.DoesNotContain("T_LEN_UNI", text);

        var scan = new ISO10360_4 { SphDiam = 25.4, UseHD = true, ScanStepHD = 0.1, ScanStepLD = 0.5, ToolName = "T1", ProgramMessage = "" };
        Assert.Equal(MTResults.ok, mgr.CreateDMISProgram(scan, "scan.dmi"));
        text = File.ReadAllText(Path.Combine(programs, "scan.dmi"));
        // A diameter of 25.4 gives a radius of 12.7, and UseHD selects the 0.1 step over the 0.5
        // one.
        Assert.Contains("T_ART_RAD=ASSIGN/12.7\r\n", text);
        Assert.Contains("T_SCANSTEP=ASSIGN/0.1\r\n", text);
    }

    [Fact]
    public void InvalidTestsAndBrokenTemplatesWriteNothing()
    {
        var mgr = NewManager(out string programs);
        // Each of these settings is refused with errGeneric.
        var refTest = new ISO10360_2 { NPointsRef = 2 };
        Assert.Equal(MTResults.errGeneric, mgr.CreateDMISProgramISO10360_2_RefM(refTest, "bad1.dmi", true));
        Assert.Equal(MTResults.errGeneric, mgr.CreateDMISProgram(new ISO10360_2 { NRepetitions = 1 }, "bad2.dmi"));
        Assert.Equal(MTResults.errGeneric, mgr.CreateDMISProgram(new ISO10360_2Probe { NPoints = 3, SphDiam = 10 }, "bad3.dmi"));
        Assert.Equal(MTResults.errGeneric, mgr.CreateDMISProgram(new ISO10360_5(), "bad4.dmi"));

        // With a folder that holds no templates, an otherwise complete ISO10360_5 test is still
        // refused.
        mgr.TemplatesDirPath = "/NoTemplates/";
        Assert.Equal(MTResults.errGeneric, mgr.CreateDMISProgram(new ISO10360_5 { SphDiam = 10, ToolName = "T1", ProgramMessage = "" }, "bad5.dmi"));
        // No refusal leaves a file behind.
        for (int i = 1; i <= 5; i++)
            Assert.False(File.Exists(Path.Combine(programs, "bad" + i + ".dmi")));
    }

    [Fact]
    public void ProgramEventsReachTheTestManager()
    {
        var mt = new CMT();
        var log = new List<string>();
        mt.OnExecutionStarted += path => log.Add("start " + path);
        mt.OnExecutionProgress += (index, step, count) => log.Add($"step {step}/{count}");
        mt.OnEndOfProgram += (ok, path, id, err) => log.Add($"end {ok} {err}");
        // The events are raised through the ITangramEvents interface of the sink that wraps the
        // CMT.
        var sink = new TangramEvents_SinkHelper(mt);
        ITangramEvents events = sink;

        // An end event before any start still records error 7 and reaches the handler.
        events.OnEndOfProgram(false, "db", 1, 7);
        Assert.Equal(7, mt.EndProgramError);
        // A start event sets the status to esStarted and clears the stored error back to 0.
        events.OnExecutionStarted("db");
        Assert.Equal(ExecStatus.esStarted, sink.ExecStatus);
        Assert.Equal(0, mt.EndProgramError);
        events.OnExecutionProgress(0, 2, 5);
        events.OnEndOfProgram(true, "db", 2, 0);
        Assert.Equal(ExecStatus.esEnded, sink.ExecStatus);
        Assert.Equal(new[] { "end False 7", "start db", "step 2/5", "end True 0" }, log);

        // With no OnMessage handler the message is reported as not handled.
        events.OnMessage("id", "prompt", "title", MessageButtons.OKOnly, MessageIcons.Information, out MessageAnswer answer, out bool handled);
        Assert.False(handled);
        // The lambda's parameter types are written out because the delegate has out parameters.
        mt.OnMessage += (string id, string p, string t, MessageButtons b, MessageIcons i, out MessageAnswer a, out bool h) => { a = MessageAnswer.Yes; h = true; };
        events.OnMessage("id", "prompt", "title", MessageButtons.OKOnly, MessageIcons.Information, out answer, out handled);
        Assert.True(handled);
        Assert.Equal(MessageAnswer.Yes, answer);
    }

    [Fact]
    public void ToolFromAMissingToolsFileIsEmpty()
    {
        // A path in a missing folder gives a tool with a TipRadius of 0 rather than an exception.
        var tool = Dalnerel.Tangram.TConfigFileFactory.GetTool(Path.Combine(Path.GetTempPath(), "no-such-dir", "Tools.xthead"), "probe");
        Assert.Equal(0, tool.TipRadius);
    }
}
