/*
 * Turns intermediate-language text into an IntermediatePartProgram of Instruction objects. Parse
 * splits the text into lines, checks every line starting with "#" against the one supported
 * version header, and sends each other trimmed line through ParseSingleInstruction. That method
 * tokenizes the line into an execution code and argument strings, builds a typed instruction, and
 * has KnownInstructions validate it before Parse appends it to the program. Labels and variables
 * are kept in dictionaries by name, so a jump, assign or increment can only use names introduced
 * on an earlier line. Labels and variables are reset on every Parse call, but one
 * ReferencesService is shared by every program and set_* instruction this parser builds.
 */
namespace Meltazo.Calibration.Tamhini.Parser
{
    using System;
    using System.Collections.Generic;
    using System.Text.RegularExpressions;
    using IntermediateCode;
    using IntermediateCode.Constructs;
    using IntermediateCode.Instructions;


    /// <summary>
    /// Intermediate code parser. This class is used to parse the intermediate code and tokenize them into instructions.
    /// </summary>
    public class IntermediateCodeParser
    {
        /// <summary>
        /// Supplies the execution codes treated as variable manipulation and validates every built
        /// instruction before it is added.
        /// </summary>
        private readonly KnownInstructions m_instructionSet;
        /// <summary>
        /// Keyed by the trimmed label name from create_label; jumps resolve their target here, so a
        /// label must be created on a line before any jump to it.
        /// </summary>
        private readonly Dictionary<string, Label> m_labels;
        /// <summary>
        /// Variables are cleared in Parse, so a second Parse on the same parser does not see
        /// variables declared by the first.
        /// </summary>
        private readonly Dictionary<string, Variable> m_variables;
        /// <summary>
        /// Created once per parser and passed to each new program and set_* instruction, so its
        /// entries outlive a single Parse call.
        /// </summary>
        private readonly ReferencesService m_referenceService;
        /// <summary>
        /// Replaced at the start of each Parse; labels and variables are created through it, so
        /// their numbering starts fresh for every program.
        /// </summary>
        private IntermediatePartProgram m_intermediatePartProgram;

        /// <summary>
        /// Header lines are compared to this exactly, with case and whitespace counting.
        /// </summary>
        private readonly string m_versionNumberString = "#Intermediate language v1.0";

        /// <summary>
        /// Initializes a new instance of the <see cref="IntermediateCodeParser"/> class.
        /// </summary>
        public IntermediateCodeParser()
        {
            this.m_variables = new Dictionary<string, Variable>();
            this.m_labels = new Dictionary<string, Label>();
            this.m_instructionSet = new KnownInstructions();
            this.m_referenceService = new ReferencesService();
        }

        /// <summary>
        /// Parses the specified intermediate code.
        /// </summary>
        /// <param name="intermediateCode">The intermediate code.</param>
        /// <exception cref="System.ArgumentNullException">intermediateCode</exception>
        /// <exception cref="ParseException">intermediate code</exception>
        /// <returns>IntermediatePartProgram.</returns>
        public IntermediatePartProgram Parse(string intermediateCode)
        {
            // Clearing first means names declared by an earlier Parse call cannot be resolved
            // against the new program.
            this.m_labels.Clear();
            this.m_variables.Clear();

            try
            {
                this.m_intermediatePartProgram = new IntermediatePartProgram(this.m_referenceService);

                Validation.StringNotEmptyOrNull(intermediateCode, "intermediateCode");

                // Splitting on both characters with empty entries removed accepts CRLF, LF or CR
                // line endings; the empty piece between \r and \n is dropped.
                char[] tokenSeparator = new char[] { '\n', '\r' };
                string[] instructions = intermediateCode.Split(tokenSeparator,
                                                               StringSplitOptions.RemoveEmptyEntries);


                foreach (string instruction in instructions)
                {
                    if (!string.IsNullOrWhiteSpace(instruction))
                    {
                        var strippedInstruction = instruction.Trim();

                        // The check and the comparison below use the untrimmed line, so
                        // "#Intermediate language v1.0 " with a trailing space is rejected as an
                        // unsupported version.
                        if (instruction.StartsWith("#", StringComparison.OrdinalIgnoreCase))
                        {
                            if (!instruction.Equals(this.m_versionNumberString))
                            {
                                throw new ParseException("Unsupported intermediate code version.");
                            }
                        }
                        else
                        {
                            // AddInstruction assigns the line number and links the previous
                            // instruction's Next to this one.
                            Instruction generatedInstruction = this.ParseSingleInstruction(strippedInstruction);
                            this.m_intermediatePartProgram.AddInstruction(generatedInstruction);
                        }
                    }
                }

                return this.m_intermediatePartProgram;
            }
            catch (ParseException)
            {
                throw;
            }
            catch (Exception ex)
            {
                // Any other failure, such as an ArgumentException for empty input, a
                // FormatException from int.Parse or a duplicate dictionary key, is wrapped so
                // callers only see ParseException, with the original kept as the inner exception.
                throw new ParseException("Parsing error.", ex);
            }
        }

        /// <summary>
        /// A case-insensitive prefix match, so any execution code beginning with
        /// set_part_program_id is handled as that instruction.
        /// </summary>
        private static bool IsSetPartProgramId(string executionCode)
        {
            bool isSetPartProgramId = false;

            if (!string.IsNullOrEmpty(executionCode))
            {
                isSetPartProgramId = executionCode.StartsWith("set_part_program_id",
                                                                StringComparison.OrdinalIgnoreCase);
            }

            return isSetPartProgramId;
        }

        /// <summary>
        /// The greedy pattern spans from the first '(' to the last ')'. The execution code is the
        /// text before '(' and the arguments are the bracketed text split on '(', ')' and ','.
        /// Example: "jump_if_equal(a, b, L1)" gives code "jump_if_equal" and arguments "a", " b", "
        /// L1". A line without parentheses becomes the whole execution code with no arguments.
        /// </summary>
        private static string[] TokenizeSingleInstruction(string parsedInstruction, out string executionCode)
        {
            var methodPattern = @"\(.*\)"; //To determine node element
            string[] splitInstruction = new string[0];
            char[] quotesTrimChars = { '(', ')',',' };

            executionCode = ""; //default definition

            if (!string.IsNullOrEmpty(parsedInstruction))
            {
                var methodSuccess = Regex.Match(parsedInstruction, methodPattern, RegexOptions.Singleline);

                if (methodSuccess.Success)
                {
                    // The pattern has no capturing groups, so only group 0, the whole match, is
                    // visited.
                    foreach (Group g in methodSuccess.Groups)
                    {
                        // Remove keeps only the text before the match index, which is the first
                        // '('.
                        executionCode = parsedInstruction.Remove(g.Index).Trim();

                        // Commas inside quotes are split too, so create_label(L1, "a, b") yields
                        // three arguments.
                        splitInstruction = g.ToString().Split(quotesTrimChars, StringSplitOptions.RemoveEmptyEntries);
                    }
                }
                else
                {
                    executionCode = parsedInstruction.Trim();
                }
            }

            return splitInstruction;
        }

        /// <summary>
        /// Each trimmed argument becomes an int if it parses as one, otherwise an invariant-culture
        /// double, otherwise the string itself. Example: "12" gives int 12, "1.5" gives 1.5, "x"
        /// gives "x".
        /// </summary>
        private static List<object> ParseArguments(string[] argStrings)
        {
            List<object> arglist = new List<object>();

            foreach (var argument in argStrings)
            {
                string trimmedArg = argument.Trim();
                double parsedValue;
                int intMatch;

                if(Int32.TryParse(trimmedArg, out intMatch))
                {
                    arglist.Add(intMatch);
                }
                else if (Double.TryParse(trimmedArg,
                                         System.Globalization.NumberStyles.Float | System.Globalization.NumberStyles.AllowThousands,
                                         System.Globalization.CultureInfo.InvariantCulture,
                                         out parsedValue))
                {
                    arglist.Add(parsedValue);
                }
                else
                {
                    arglist.Add(trimmedArg);
                }

            }

            return arglist;
        }

        /// <summary>
        /// For a comment line without parentheses, the whole line is the execution code, so the
        /// "//" prefix is checked here.
        /// </summary>
        private static bool IsCommentInstruction(string executionCode)
        {
           return executionCode.StartsWith("//",
                                            StringComparison.OrdinalIgnoreCase);
        }

        /// <summary>
        /// An exact, case-sensitive match, unlike the prefix checks for jumps and comments.
        /// </summary>
        private static bool IsCreateLabelInstruction(string executionCode)
        {
            return executionCode.Equals("create_label");
        }

        /// <summary>
        /// Any code starting with "jump", in any case, is treated as a conditional jump needing
        /// three arguments.
        /// </summary>
        private static bool IsJumpInstruction(string executionCode)
        {
            bool isJumpInstruction = false;

            if (!string.IsNullOrEmpty(executionCode))
            {
                isJumpInstruction = executionCode.StartsWith("jump", 
                                                                StringComparison.OrdinalIgnoreCase);
            }

            return isJumpInstruction;
        }

        /// <summary>
        /// Strips one pair of surrounding quotes, or else removes every quote. Example: "\"Start\""
        /// gives Start, and Start"x gives Startx. Null or whitespace input raises a ParseException.
        /// </summary>
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Naming", "CA2204:Literals should be spelled correctly", MessageId = "createlabel")]
        private static string ParseComment(string input)
        {
            if (!string.IsNullOrWhiteSpace(input))
            {
                string strippedComment = input.Trim();
                if (strippedComment.StartsWith("\"", StringComparison.OrdinalIgnoreCase) && strippedComment.EndsWith("\"", StringComparison.OrdinalIgnoreCase))
                {
                    return strippedComment.Substring(1, strippedComment.Length - 2);
                }
                else
                {
                   return  strippedComment.Replace("\"", "");
                }
            }

            throw new ParseException("Invalid comment block in the create_label instruction.");
        }

        private Instruction AddLabelInstruction(string[] argStrings)
        {
            // Exactly a name and a comment are required; a quoted comment containing a comma fails
            // this check.
            if (argStrings.Length != 2)
            {
                throw new ParseException("Invalid create label instruction.");
            }

            string labelName = argStrings[0].Trim();
            string comment = ParseComment(argStrings[1]);

            // CreateNewLabel rejects a name already used in this program before the dictionary Add
            // below can see a duplicate.
            Label label = this.m_intermediatePartProgram.CreateNewLabel(labelName);
            CreateLabelInstruction createLabelInstruction = new CreateLabelInstruction(label, comment);
            // Linking the label back to its instruction lets later code reach the labelled
            // position from the label.
            label.AttachedInstruction = createLabelInstruction;
            this.m_labels.Add(labelName, label);

            return createLabelInstruction;
        }

        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Performance", "CA1822:MarkMembersAsStatic")]
        [System.Diagnostics.CodeAnalysis.SuppressMessage("Microsoft.Usage", "CA1801:ReviewUnusedParameters", MessageId = "argStrings")]
        private Instruction CreateCommentInstruction(string executionCode, string[] argStrings)
        {
            // Every "//" occurrence is removed, not only the leading one. Example: "// home"
            // becomes " home", which CommentInstruction then trims.
            return new CommentInstruction(executionCode.Replace("//", ""));
        }

        private Instruction CreateJumpInstruction(string executionCode, string[] argStrings)
        {
            // Exactly two variable names followed by a label name are required.
            if (argStrings.Length != 3)
            {
                throw new ParseException("Invalid jump statement.");
            }

            var firstVariable = argStrings[0].Trim();

            if (!this.m_variables.ContainsKey(firstVariable))
            {
                throw new ParseException("Undeclared variable " + firstVariable);
            }

            Variable variableA = this.m_variables[firstVariable];

            var secondVariable = argStrings[1].Trim();

            if (!this.m_variables.ContainsKey(secondVariable))
            {
                throw new ParseException("Undeclared variable " + secondVariable);
            }

            Variable variableB = this.m_variables[secondVariable];

            Label label = null;
            // With the length fixed at three, this is the third argument.
            string labelName = argStrings[argStrings.Length - 1].Trim();

            if (!this.m_labels.ContainsKey(labelName))
            {
                throw new ParseException("Invalid label found. Label: " + labelName);
            }
           
            label = this.m_labels[labelName];
            return new ConditionalJump(executionCode, variableA, variableB, label);
        }

        private Instruction CreateVariableManipulationInstruction(string executionCode, string[] argStrings)
        {
            // Assignment declares the variable on first use and reuses it afterwards; reassigning
            // an existing name creates no new variable.
            if (executionCode.Equals("assign"))
            {
                if (argStrings.Length != 2)
                {
                    throw new ParseException("Invalid variable assignment instruction.");
                }

                string variableName = argStrings[0].Trim();
                string unparsedString = argStrings[1].Trim();

                // The value is parsed before the variable is declared, so a non-integer value,
                // which throws FormatException, leaves no variable behind.
                int value = int.Parse(unparsedString,System.Globalization.CultureInfo.InvariantCulture);

                if (!this.m_variables.ContainsKey(variableName))
                {
                    Variable variable = this.m_intermediatePartProgram.CreateNewVariable(variableName);
                    this.m_variables.Add(variableName, variable);
                }

                return new AssignmentInstruction(this.m_variables[variableName], value);
            }
            else if (executionCode.Equals("increment_variable"))
            {
                if (argStrings.Length != 2)
                {
                    throw new ParseException("Invalid variable assignment instruction.");
                }

                string variableName = argStrings[0].Trim();
                var argument = argStrings[1].Trim();

                // Unlike assign, increment never declares a variable, so it must follow an assign
                // for the same name.
                if (!this.m_variables.ContainsKey(variableName))
                {
                    throw new ParseException("Undeclared variable. Name: " + variableName);
                }

                int value = int.Parse(argument,System.Globalization.CultureInfo.InvariantCulture);

                return new IncrementVariable(this.m_variables[variableName],value );
            }

            // Reached only for codes in the variable-manipulation list other than assign and
            // increment_variable.
            return null;
        }

        private bool IsVariableManipulationInstruction(string executionCode)
        {
            // An exact, case-sensitive lookup in the list KnownInstructions provides.
            return this.m_instructionSet.VariableManipulationInstructions.Contains(executionCode);
        }

        private Instruction ParseSingleInstruction(string parsedInstruction)
        {
            Instruction instruction;
            string executionCode;

            string[] rawArgStrings = TokenizeSingleInstruction(parsedInstruction, out executionCode); //Tokenize the instruction

            instruction = PrepareSingleInstruction(executionCode, rawArgStrings);

            // Validation runs on the built instruction, after any labels or variables it
            // introduced have been registered.
            this.m_instructionSet.ValidateInstruction(instruction);

            return instruction;
        }

        private Instruction PrepareSingleInstruction(string executionCode, string[] argStrings)
        {
            Instruction instruction = null;//Will default to null
            
            // Jumps, labels, comments and variable manipulation take precedence; only when none
            // match is a null returned and the checks below run.
            instruction = IsPrimitiveInstruction(executionCode, argStrings, instruction);

            //Check various operations
            if (instruction == null)
            {
                if (IsSetPartProgramId(executionCode))
                {
                    // Only the first parsed argument is used; with no arguments the index throws,
                    // and Parse reports it as a ParseException.
                    instruction = new SetPartProgramId(ParseArguments(argStrings)[0], this.m_referenceService);
                }
                else if (executionCode.Equals("set_units_to_mm"))
                {
                    instruction = new SetUnitsAsMillimetres( this.m_referenceService);
                }
                else if (executionCode.Equals("set_units_to_inches"))
                {
                    instruction = new SetUnitsAsInches(this.m_referenceService);
                }
                else if (executionCode.Equals("set_feedrate"))
                {
                    instruction = new SetFeedrate(ParseArguments(argStrings)[0], this.m_referenceService);
                }
                else
                {
                   // Any unrecognised code becomes a plain Instruction carrying its parsed
                   // arguments, leaving acceptance to ValidateInstruction.
                   instruction = new Instruction(executionCode);

                    foreach (var o in ParseArguments(argStrings))
                    {
                        instruction.Arguments.Add(o);
                       
                    }
                }
            }

            return instruction;
        }

        private Instruction IsPrimitiveInstruction(string executionCode, string[] argStrings, Instruction instruction)
        {
            // The order of these checks decides precedence: a code starting with "jump" never
            // reaches the comment or variable checks.
            if (IsJumpInstruction(executionCode))
            {
                instruction = CreateJumpInstruction(executionCode, argStrings);
            }
            else if (IsCreateLabelInstruction(executionCode))
            {
                instruction = AddLabelInstruction(argStrings);
            }
            else if (IsCommentInstruction(executionCode))
            {
                instruction = CreateCommentInstruction(executionCode, argStrings);
            }
            else if (IsVariableManipulationInstruction(executionCode))
            {
                instruction = CreateVariableManipulationInstruction(executionCode, argStrings);
            }

            // When no check matches, the instruction passed in is returned unchanged, which is
            // null from the only caller.
            return instruction;
        }
    }
}
