/*
 * Tests the I++ command classes by feeding them argument items the way the server's parser does,
 * then comparing the text they format back. It also checks how responses and errors format. Check
 * is a small tokenizer that splits argument text into parallel lists of item types, numbers,
 * strings and keyword ids. Create builds the command class from its name by reflection. The line
 * tests cut the tag and name out of a full protocol line, run Check on the text inside the outer
 * parentheses and expect zero, then compare getCommandString. The error tests expect Check to
 * return the parser error number.
 */
using System;
using System.Collections.Generic;
using Vallerix.Cmm.Server.Interface;
using Xunit;

namespace CmmInterface.Tests
{
    public class IppCommandTests
    {
        // Splits the argument text of an I++ line into the items that the server's parser hands
        // to CheckArguments; keywords are looked up in the interface's own keyword table.
        static int Check(Command cmd, string args)
        {
            // The keyword table is static, so it is filled on the first call and reused by every
            // later one.
            if (EnumCollection.keyWords.Count == 0) EnumCollection.FillKeywordDict();
            var types = new List<argItemType>(); var dbl = new List<double>(); var str = new List<string>(); var key = new List<Tuple<int, Type>>();
            for (int i = 0; i < args.Length; i++)
            {
                // Each item adds one entry to all four lists, so a single index refers to the same
                // item in each of them. Unused slots hold 0, null, or the (-1, Enum) tuple that
                // marks "no keyword".
                char c = args[i]; argItemType t; double d = 0; string s = null; Tuple<int, Type> k = Tuple.Create<int, Type>(-1, typeof(Enum));
                if (c == ' ') continue;
                if (c == ',') t = argItemType.ARGCOMMA;
                else if (c == '.') t = argItemType.ARGDOT;
                else if (c == '(') t = argItemType.ARGPARENOPN;
                else if (c == ')') t = argItemType.ARGPARENCLS;
                else if (c == '$') t = argItemType.ARGDOLLAR;
                else if (c == '"') { int e = args.IndexOf('"', i + 1); s = args.Substring(i + 1, e - i - 1); i = e; t = argItemType.ARGSTRING; }
                else
                {
                    // A word runs over letters, digits and minus signs. A dot joins the word only
                    // when the word began with a digit or a minus. So "-5.5" stays one number,
                    // while "Tool.A" splits into Tool, a dot item, and A.
                    int e = i; while (e < args.Length && (char.IsLetterOrDigit(args[e]) || args[e] == '-' || (args[e] == '.' && (char.IsDigit(args[i]) || args[i] == '-')))) e++;
                    // i is left on the word's last character, so the loop's increment moves on to
                    // the next one.
                    s = args.Substring(i, e - i); i = e - 1;
                    // Invariant culture keeps "." as the decimal point. Text that does not parse
                    // as a number, such as SingleShot, becomes a keyword, and a keyword missing
                    // from the table gets the (-1, Enum) marker.
                    if (double.TryParse(s, System.Globalization.NumberStyles.Float, System.Globalization.CultureInfo.InvariantCulture, out d)) t = argItemType.ARGDOUBLE;
                    else { t = argItemType.ARGKEYWORD; EnumCollection.keyWords.TryGetValue(s, out k); k = k ?? Tuple.Create<int, Type>(-1, typeof(Enum)); }
                }
                types.Add(t); dbl.Add(d); str.Add(s); key.Add(k);
            }
            // The fourth argument is the length of the raw argument text, not the item count.
            return cmd.CheckArguments(types.Count, dbl.ToArray(), key.ToArray(), args.Length, str.ToArray(), types.ToArray());
        }

        // The server creates the command class from the name in the line, as its parser does.
        static Command Create(string name, int tag)
        {
            // The assembly-qualified name makes Type.GetType search that assembly. A name with no
            // matching class gives null, as the FlyCommand check further down shows.
            Type t = Type.GetType("Vallerix.Cmm.Server.Interface." + name + "Command, Vallerix.Cmm.Server.Interface");
            return (Command)Activator.CreateInstance(t, tag);
        }

        [Theory]
        [InlineData("00001 StartSession()", "00001 StartSession()")]
        [InlineData("00002 GetDMEVersion()", "00002 GetDMEVersion()")]
        [InlineData("00003 GoTo(X(1), Y(2), Z(3))", "00003 GoTo(X(1.000000), Y(2.000000), Z(3.000000))")]
        [InlineData("00004 GoTo(Z(-5.5), Tool.A(90))", "00004 GoTo(Z(-5.500000), Tool.A(90.000000))")]
        [InlineData("00005 Get(X(), Tool.B())", "00005 Get(X(), Tool.B())")]
        [InlineData("00006 GetProp(Tool.GoToPar.Speed(), Tool.PtMeasPar.Accel())", "00006 GetProp(Tool.GoToPar.Speed(), Tool.PtMeasPar.Accel())")]
        [InlineData("00007 ChangeTool(\"Probe1\")", "00007 ChangeTool(\"Probe1\")")]
        [InlineData("00008 GetErrorInfo(1003)", "00008 GetErrorInfo(1003)")]
        public void LineParsesIntoItsCommandAndFormatsBack(string line, string expected)
        {
            // For "00003 GoTo(X(1), Y(2), Z(3))": the first five characters give tag 3, and the
            // name runs from index 6 to the first "(" to give GoTo. The argument text drops that
            // "(" and the final ")", leaving "X(1), Y(2), Z(3)".
            int open = line.IndexOf('(');
            Command cmd = Create(line.Substring(6, open - 6), int.Parse(line.Substring(0, 5)));
            Assert.Equal(0, Check(cmd, line.Substring(open + 1, line.Length - open - 2)));
            // Numbers are formatted with six decimals, so X(1) comes back as X(1.000000). Empty
            // parentheses and quoted strings come back unchanged.
            Assert.Equal(expected, cmd.getCommandString());
        }

        [Fact]
        public void ResponsesAndErrorsFormatAsProtocolLines()
        {
            var tag = new Tag(3, tagIdType.CommandTag);
            // Ack and Complete format as "&" and "%" after the five-digit tag.
            Assert.Equal("00003 &", new Response(tag, responseNameType.Ack).getResponseString());
            Assert.Equal("00003 %", new Response(tag, responseNameType.Complete).getResponseString());
            Assert.Equal("00002 # DMEVersion(\"4.0\")", new GetDMEVersionResponse(2, "4.0").getResponseString());
            Assert.Equal("00004 # GetNamedCsyTransformation(\"Part\", 1.000000, 2.000000, 3.000000, 10.00, 20.00, 30.00)",
                new GetNamedCsyTransformationResponse(4, "Part", 1, 2, 3, 10, 20, 30).getResponseString());
            // An unknown command name has no class; the server answers with the protocol error.
            Assert.Null(Type.GetType("Vallerix.Cmm.Server.Interface.FlyCommand, Vallerix.Cmm.Server.Interface"));
            string err = new ErrorResponse(tag, errorNameType.IllegalCommand, "Parser").getResponseString();
            Assert.StartsWith("00003 ! Error(", err);
            // The IllegalCommand error appears with its number written as 0507.
            Assert.Contains(", 0507, \"Parser\"", err);
        }

        [Fact]
        public void AResponseWhoseTagWasSetToNullIsFinalizedQuietly()
        {
            var r = new Response(new Tag(3, tagIdType.CommandTag), responseNameType.Complete) { Tag = null };
            // Finalization is suppressed so the garbage collector does not run it a second time.
            // The protected Finalize is then invoked directly by reflection, and the test passes
            // if that call throws nothing while Tag is null.
            GC.SuppressFinalize(r);
            typeof(Response).GetMethod("Finalize", System.Reflection.BindingFlags.Instance | System.Reflection.BindingFlags.NonPublic).Invoke(r, null);
        }

        [Theory]
        [InlineData("GoTo", "X(1), X(2)", parserCmdErrorId.X_ARGUMENT_USED_TWICE)]
        [InlineData("GoTo", "", parserCmdErrorId.X_Y_Z_ALL_MISSING)]
        [InlineData("GoTo", "Y()", parserCmdErrorId.Y_NOT_FOLLOWED_BY_NUMBER_IN_PARENS)]
        [InlineData("GoTo", "X(1),", parserCmdErrorId.BAD_ARGUMENTS)]
        [InlineData("GoTo", "Tool.A(1), Tool.A(2)", parserCmdErrorId.TOOL_A_ARGUMENT_USED_TWICE)]
        [InlineData("Get", "X(1)", parserCmdErrorId.ARGUMENT_MUST_END_WITH_EMPTY_PARENTHESES)]
        [InlineData("GetProp", "Tool.GoToPar.Speed", parserCmdErrorId.ARGUMENT_MUST_END_WITH_EMPTY_PARENTHESES)]
        [InlineData("GetErrorInfo", "1.5", parserCmdErrorId.ARGUMENT_MUST_BE_INTEGER)]
        [InlineData("ChangeTool", "Probe1", parserCmdErrorId.ARGUMENT_MUST_BE_STRING)]
        [InlineData("ScanOnLine", "1, 2", parserCmdErrorId.BAD_COMMAND_ARGUMENTS)]
        public void BadArgumentsGiveTheParserErrorNumber(string name, string args, parserCmdErrorId expected)
        {
            // Check returns the parser error as a plain number, so the enum is cast to int before
            // comparing. An empty argument string produces no items at all.
            Assert.Equal((int)expected, Check(Create(name, 9), args));
        }

        [Fact]
        public void QualifyAndCalibrateReadTheSphereKeywordsTheyWrite()
        {
            var q = new QualifyCommand(9);
            Assert.Equal(0, Check(q, "Sphere.Diameter(25)"));
            Assert.Equal("00009 Qualify(Sphere.Diameter(25.000000))", q.getCommandStringT("00009"));
            q = new QualifyCommand(9);
            // A radius of 12.5 is stored as a diameter of 25, so both spellings format back as
            // Sphere.Diameter(25.000000).
            Assert.Equal(0, Check(q, "Sphere.Radius(12.5)"));
            Assert.Equal("00009 Qualify(Sphere.Diameter(25.000000))", q.getCommandStringT("00009"));
            var c = new CalibrateCommand(10);
            Assert.Equal(0, Check(c, "Sphere.Radius(12.5)"));
            Assert.Equal("00010 Calibrate(Sphere.Diameter(25.000000))", c.getCommandStringT("00010"));
            // The "$" item separates two sphere settings in one call, and Calibrate refuses that
            // with its own error constant.
            Assert.Equal(Error.ERROR_CALIBRATE_MULTIPLE_SETTINGS, Check(new CalibrateCommand(11), "Sphere.Diameter(25) $ Sphere.Radius(12.5)"));
        }

        [Fact]
        public void DataAcquireNeedsEveryPointAndTheSpeed()
        {
            Assert.Equal(0, Check(new DataAcquireCommand(9), "\"a\", SingleShot, \"s\", 1, 1, 2, 3, 0, 0, 1, 0, 0, 0, 10"));
            // A list that ends after the point count or within the points is refused, rather than
            // run with zeroed points.
            Assert.Equal((int)parserCmdErrorId.TOO_FEW_ARGUMENTS, Check(new DataAcquireCommand(9), "\"a\", SingleShot, \"s\", 2"));
            Assert.Equal((int)parserCmdErrorId.TOO_FEW_ARGUMENTS, Check(new DataAcquireCommand(9), "\"a\", SingleShot, \"s\", 1, 1, 2, 3"));
        }

        [Fact]
        public void ErrorClassesOverrideTheTableEntry()
        {
            IppError e = new Error0002();
            // Each error class reports its own text, number and severity through the IppError
            // interface.
            Assert.Equal("No space at pos. 6", e.getText());
            Assert.Equal((int)errorNameType.NoSpaceAtPos6, e.getNumber());
            Assert.Equal((int)severityLevel.Fatal, new Error8001().getSeverity());
        }
    }
}
