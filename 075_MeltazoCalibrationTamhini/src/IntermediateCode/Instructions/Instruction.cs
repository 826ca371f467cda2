/*
 * Holds one intermediate-code instruction and turns it into target controller lines.
 * ConvertInstruction looks up the instruction set's template lines for ExecutionCode and first
 * replaces {{Key}} placeholders with values from the ReferencesService. When there are arguments,
 * it then fills the {0}, {1}, ... slots with string.Format, after converting Label and Variable
 * arguments through IProgramIdentifier.Convert. ToIntermediateCode and ToString both render the
 * code with its arguments in parentheses; they differ only in how identifiers are printed.
 * Subclasses can override LineNumber, ConvertInstruction and ToIntermediateCode.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Text;
using System.Text.RegularExpressions;
using Meltazo.Calibration.Tamhini.IntermediateCode.Constructs;
using Meltazo.Calibration.Tamhini.Parser;

namespace Meltazo.Calibration.Tamhini.IntermediateCode.Instructions
{
    public class Instruction
    {
        /// <summary>
        /// Line numbers are off by default; the second constructor lets callers such as
        /// LabelledInstruction turn them on.
        /// </summary>
        public Instruction(string executionCode)
        {
            ExecutionCode = executionCode;
            Arguments = new List<Object>();
            ShowLineNumber = false;
        }

        public Instruction(string executionCode, bool showLineNumbers)
        {
            ExecutionCode = executionCode;
            Arguments = new List<Object>();
            ShowLineNumber = showLineNumbers;
        }

        public IList<Object> Arguments { get; private set; }

        public string ExecutionCode { get; set; }

        /// <summary>
        /// Virtual so subclasses can supply it; ConvertInstruction compares numeric arguments
        /// against this value.
        /// </summary>
        public virtual int LineNumber { get; set; }

        public Instruction Next { get; set; }

        public bool ShowLineNumber { get; set; }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Design", "CA1002:DoNotExposeGenericLists")]
        public virtual List<string> ConvertInstruction(InstructionSet instructionSet, ReferencesService referencesService)
        {
            Validation.NotNull(instructionSet, "instructionSet");

            var targetCode = new List<string>();

            var parsedInstruction = instructionSet.InstructionMaps.Where(s => s.Instruction.Equals(ExecutionCode)).Select(s => s.MapTo).FirstOrDefault();

            if (parsedInstruction == null)
            {
                parsedInstruction = new List<string>();
            }

            // Placeholders must be replaced before string.Format runs, because Format would
            // otherwise turn {{Key}} into a literal {Key}.
            parsedInstruction = SubstituteProgramReferences(parsedInstruction, referencesService);

            if (parsedInstruction != null)
            {
                if (Arguments.Any())
                {
                    var arguments = new List<Object>();
                    foreach (var arg in Arguments)
                    {
                        var programIdentifier = arg as IProgramIdentifier;

                        if (programIdentifier != null)
                        {
                            arguments.Add(programIdentifier.Convert(instructionSet));
                        }
                        else
                        {
                            // A plain argument that equals this instruction's own line number is
                            // passed on as an int. With LineNumber 12, the string "12" becomes 12,
                            // while "7" stays a string.
                            var argInt = 0;

                            if (arg != null && int.TryParse(arg.ToString(), out argInt) && (Convert.ToInt32(arg, CultureInfo.InvariantCulture) == LineNumber))
                            {
                                arguments.Add(Convert.ToInt32(argInt, CultureInfo.InvariantCulture));
                            }
                            else
                            {
                                arguments.Add(arg);
                            }
                        }
                    }

                    // Every template line is formatted with the same argument array, so {0} always
                    // means the first argument. A slot with no matching argument, such as {3} with
                    // two arguments, raises InstructionFormatException carrying the code and the
                    // template line.
                    foreach (var s in parsedInstruction)
                    {
                        try
                        {
                            targetCode.Add(string.Format(CultureInfo.InvariantCulture, s, arguments.ToArray()));
                        }
                        catch (FormatException e)
                        {
                            throw new InstructionFormatException(ExecutionCode, s + "\n" + e.Message);
                        }
                    }
                }
                else
                {
                    // Without arguments the template lines are copied unformatted, so any
                    // {0}-style text or doubled braces left in them stay as written.
                    foreach (var s in parsedInstruction)
                    {
                        targetCode.Add(s);
                    }
                }
            }
            return targetCode;
        }

        /// <summary>
        /// Identifiers print by Name, so code assign with a Variable named i and the value 5 gives
        /// assign(i, 5). With no arguments only the code is written, without parentheses.
        /// </summary>
        public virtual string ToIntermediateCode()
        {
            var sb = new StringBuilder();

            sb.Append(ExecutionCode);

            if (Arguments.Any())
            {
                sb.Append("(");
                for (int i = 0; i < Arguments.Count; i++)
                {
                    Object arg = Arguments.ElementAt(i);

                    var programIdentifier = arg as IProgramIdentifier;

                    if (programIdentifier != null)
                    {
                        sb.Append(programIdentifier.Name);
                    }
                    else
                    {
                        sb.Append(arg);
                    }

                    if (i < Arguments.Count() - 1)
                    {
                        sb.Append(", ");
                    }
                }
                sb.Append(")");
            }

            return sb.ToString();
        }

        /// <summary>
        /// Unlike ToIntermediateCode, identifiers print through their own ToString, which is the
        /// line number for a Label and the Id for a Variable.
        /// </summary>
        public override string ToString()
        {
            var sb = new StringBuilder();
            sb.Append(ExecutionCode);

            if (Arguments.Any())
            {
                sb.Append("(");
                for (int i = 0; i < Arguments.Count; i++)
                {
                    sb.Append(Arguments.ElementAt(i));

                    if (i < Arguments.Count() - 1)
                    {
                        sb.Append(", ");
                    }
                }
                sb.Append(")");
            }

            return sb.ToString();
        }

        /// <summary>
        /// Each {{Key}} in a template line is replaced with FetchReference(Key).ToString(). The
        /// list passed in is updated in place and returned, and each later match in a line works on
        /// the already-updated text.
        /// </summary>
        private static List<string> SubstituteProgramReferences(List<string> parsedInstruction, ReferencesService referencesService)
        {
            var regex = @"\{{(.*?)\}}";

            var substitutedInstruction = parsedInstruction;

            for (int index = 0; index < parsedInstruction.Count; index++)
            {
                var matcher = Regex.Matches(parsedInstruction[index], regex, RegexOptions.Singleline);

                if (matcher.Count > 0)
                {
                    foreach (Group linq in matcher)
                    {
                        var key = linq.Value.Replace("{", "").Replace("}", "");

                        substitutedInstruction[index] = parsedInstruction[index].Replace(linq.Value, referencesService.FetchReference(key).ToString());
                    }
                }
            }
            return substitutedInstruction;
        }
    }
}
