/*
 * ControllerTranslationService.MapInstructionSet turns intermediate-language text into controller
 * lines through a named map. These tests check the full output of a small program, the
 * ParseException message for each kind of malformed line, the InstructionFormatException raised by
 * a faulty map template, and how WcfCartoGenerateService lists controllers and warns about bad map
 * files. Every program starts with Header, the version line the parser checks first. The
 * constructor resets the shared controller set to the shipped map because two tests here add extra
 * map files to it.
 */
using System.IO;
using System.Linq;
using System.ServiceModel;
using Meltazo.Calibration.Tamhini;
using Meltazo.Calibration.Tamhini.IntermediateCode;
using Meltazo.Calibration.Tamhini.Parser;
using Meltazo.Tamhini.Remoting;
using Meltazo.Tamhini.Remoting.v1;
using Xunit;

namespace PartProgram.Tests
{
    public class TranslationTests
    {
        /// <summary>
        /// Any other version, such as v2.0, is refused.
        /// </summary>
        private const string Header = "#Intermediate language v1.0\n";

        public TranslationTests()
        {
            GenerationTests.UseMaps(GenerationTests.ShippedMap);
        }

        private static string Translate(string code, string controller = "Fanuc 30i")
        {
            return ControllerTranslationService.MapInstructionSet(code, new InstructionSetMapper(controller));
        }

        [Fact]
        public void IntermediateCodeBecomesControllerLines()
        {
            string program = Translate(Header + "start\nset_part_program_id(P1)\nset_feedrate(250)\nassign(n, 0)\n" +
                "create_label(top, \"again\")\nmove_linear(Y, 2.5)\nincrement_variable(n, 1)\njump_if_less(n, n, top)\n// done\nstop");

            // set_part_program_id(P1) gives OP1. The first assigned variable n becomes #101, label
            // top becomes N50 with its comment, jump_if_less(n, n, top) becomes IF [#101 LT #101]
            // GOTO 50, and // done becomes (done).
            Assert.Equal("%\r\nOP1\r\nF250\r\n#101=0\r\nN50 (again)\r\nG01 Y2.5\r\n#101=#101+1\r\nIF [#101 LT #101] GOTO 50\r\n(done)\r\n%\r\n", program);
        }

        /// <summary>
        /// Each row pairs a program with the exact message expected.
        /// </summary>
        [Theory]
        [InlineData("#Intermediate language v2.0\nstart", "Unsupported intermediate code version.")]
        [InlineData(Header + "fly_to(X, 1)", "Invalid instruction found. Instruction: fly_to(X, 1)")]
        [InlineData(Header + "assign(a, 0)\njump_if_less(a, b, top)", "Undeclared variable b")]
        [InlineData(Header + "assign(a, 0)\njump_if_less(a, a, top)", "Invalid label found. Label: top")]
        [InlineData(Header + "increment_variable(a, 1)", "Undeclared variable. Name: a")]
        [InlineData(Header + "assign(a, 1.5)", "Parsing error.")]
        [InlineData(Header + "create_label(l, \"x\")\ncreate_label(l, \"y\")", "Label already exists. Label: l")]
        [InlineData(Header + "create_label(l, )", "Invalid comment block in the create_label instruction.")]
        public void MalformedLinesGiveTheParsersException(string code, string message)
        {
            var exception = Assert.Throws<ParseException>(() => Translate(code));
            Assert.Equal(message, exception.Message);
        }

        [Fact]
        public void MapTemplateWithTooFewArgumentsGivesInstructionFormatException()
        {
            string bad = Path.Combine(Path.GetTempPath(), "partprog-bad.json");
            // The move_linear template has three placeholders, but move_linear(X, 1) supplies two
            // arguments.
            File.WriteAllText(bad, "{ \"Controller\": \"Bad\", \"EndOfLineFormat\": \"\\n\", \"InstructionMaps\": [ { \"Instruction\": \"move_linear\", \"MapTo\": [ \"{0}{1}{2}\" ] } ] }");
            // Both maps are loaded, so the "Bad" controller can be found.
            GenerationTests.UseMaps(GenerationTests.ShippedMap, bad);

            var exception = Assert.Throws<InstructionFormatException>(() => Translate(Header + "move_linear(X, 1)", "Bad"));
            Assert.Equal("move_linear", exception.InstructionName);
        }

        [Fact]
        public void ServiceListsControllersAndWarnsOfBadMapFiles()
        {
            var service = new WcfCartoGenerateService();
            Assert.Equal(new[] { "Fanuc 30i" }, service.FetchAvailableControllerNames());
            Assert.Equal("", service.GetInvalidControllersWarning());
            var definition = service.GetControllerDefinition("Fanuc 30i");
            Assert.Equal(new[] { "Fanuc 30i", ".nc", "US-ASCII" }, new[] { definition.ControllerName, definition.FileExtension, definition.PreferredEncoding });
            Assert.Equal("Controller name not found.", Assert.Throws<FaultException<WcfCartoGenerateFault>>(() => service.GetControllerDefinition("Unknown")).Detail.Message);

            string unnamed = Path.Combine(Path.GetTempPath(), "partprog-unnamed.json");
            // A map with no controller name is left out of the list and reported by the warning.
            File.WriteAllText(unnamed, "{ \"FileExtension\": \".x\" }");
            GenerationTests.UseMaps(GenerationTests.ShippedMap, unnamed);
            Assert.Single(service.FetchAvailableControllerNames());
            Assert.Equal("Unsupported controller files found", service.GetInvalidControllersWarning());

            // Loading the same file twice gives a duplicate name. It is listed once and reported
            // by the warning.
            GenerationTests.UseMaps(GenerationTests.ShippedMap, GenerationTests.ShippedMap);
            Assert.Single(service.FetchAvailableControllerNames());
            Assert.Equal("Duplicate controller name files found", service.GetInvalidControllersWarning());
        }
    }
}
