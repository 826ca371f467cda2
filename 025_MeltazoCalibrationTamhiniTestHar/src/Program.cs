/*
 * Command-line harness that loads a part-program input from a JSON file and turns it into two text
 * files through the client. The input is deserialized once and reused for both calls. Intermediate
 * code is generated and written first, then the part program for the named controller.
 */
using Newtonsoft.Json;
using Meltazo.Tamhini.Client;
using Meltazo.Tamhini.Client.PartProgramService;
using System;
using System.IO;
using System.Text;

namespace Meltazo.Calibration.Tamhini.TestHarness
{
    public class Program
    {
        static void Main(string[] args)
        {
            // Exactly three arguments are required. Otherwise help is shown and the process waits
            // for a key before exiting, without reading or writing files.
            if (args.Length != 3)
            {
                PrintHelp();
                Console.ReadKey();
                return;
            }
            string controllerName = args[0];
            string jsonPath = args[1];
            string outputPath = args[2];
            JsonSerializer serializer = JsonSerializer.Create();
            using (TextReader reader = new StreamReader(jsonPath))
            {
                WcfPartProgramInput input = serializer.Deserialize<WcfPartProgramInput>(new JsonTextReader(reader));
                TamhiniClient client = TamhiniClient.Create();

                string intermediateProgram = client.GenerateIntermediateCode(input);

                // The fixed relative name resolves against the current directory and is
                // overwritten on each run.
                using (TextWriter intermediateWriter = new StreamWriter("intermediate.txt"))
                {
                    intermediateWriter.Write(intermediateProgram);
                    Console.WriteLine("Intermediate program has been generated.");
                }

                // The intermediate file is already closed by this point, so it stays on disk even
                // if this call throws.
                string partProgram = client.GeneratePartProgram(input, controllerName);

                using (TextWriter writer = new StreamWriter(outputPath))
                {
                    writer.Write(partProgram);
                    Console.WriteLine("Part program has been generated.");
                }
            }
        }

        private static void PrintHelp()
        {
            StringBuilder sb = new StringBuilder();
            sb.AppendLine("Application usage is shown below\n");
            sb.AppendLine("TestHarness.exe [ARG1] [ARG2] [ARG3]");
            sb.AppendLine("ARG1 = ControllerName");
            sb.AppendLine("ARG2 = path to input JSON file");
            sb.AppendLine("ARG3 = path to output the part program file");
            Console.WriteLine(sb.ToString());
        }
    }
}
