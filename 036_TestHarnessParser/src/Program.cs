/*
 * Reads an intermediate-code file, has the translation client convert it into a part program for
 * the named controller, and writes that text to the output path. Exactly three arguments are
 * expected, in the order controller, input path, output path.
 */
using Meltazo.Tamhini.Client;
using System;
using System.IO;
using System.Text;

namespace TestHarnessParser
{
    class Program
    {
        static void Main(string[] args)
        {
            // Any other argument count, including none, prints usage and waits for a keypress
            // instead of translating.
            if(args.Length != 3)
            {
                PrintHelp();
                Console.ReadKey();
                return;
            }

            var controller = args[0];
            var inputFile = args[1];
            var outputFile = args[2];

            using (TextReader inputF = new StreamReader(inputFile))
            {
                // The whole input file is read into one string before translation.
                var intermediateCode = inputF.ReadToEnd();
                
                var client = TamhiniClient.Create();
                var partProgramContent = client.TranslateIntermediateCode(intermediateCode, controller);
                // The output file is only created or overwritten after translation returns, so a
                // translation that throws leaves any existing output file unchanged.
                using (TextWriter textWrite = new StreamWriter(outputFile))
                {
                    textWrite.Write(partProgramContent);
                    Console.WriteLine("Part program has been generated.");
                }
            }
        }

        private static void PrintHelp()
        {
            StringBuilder help = new StringBuilder();

            help.AppendLine("Application usage is shown below\n");
            help.AppendLine("Parser.exe [ARG1] [ARG2] [ARG3]");
            help.AppendLine("ARG1 = ControllerName");
            help.AppendLine("ARG2 = path to input intermediate file");
            help.AppendLine("ARG3 = path to output the part program file");

            Console.WriteLine(help.ToString());
        }
    }
}
