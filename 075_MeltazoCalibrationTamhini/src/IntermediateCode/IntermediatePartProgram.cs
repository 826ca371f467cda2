namespace Meltazo.Calibration.Tamhini.IntermediateCode
{
    using System;
    using System.Collections.Generic;
    using System.Linq;
    using System.Text;
    using Constructs;
    using Instructions;
    using Parser;

    /// <summary>
    /// Intermediate part program.
    /// </summary>
    public class IntermediatePartProgram
    {
        /// <summary>
        /// With defaults, numbers run 10, 20, 30 and so on.
        /// </summary>
        private const int DefaultIncrement = 10;
        private const int DefaultLineNumber = 10;

        private readonly Dictionary<int, Label> m_labels;
        private readonly IList<Instruction> m_programInstructions;
        private readonly ReferencesService m_referencesService;
    
        private readonly string m_endOfStatement = "\r\n";

        private int m_labelCount;
        private int m_variableCount;

        /// <summary>
        /// Initializes a new instance of the <see cref="IntermediatePartProgram"/> class.
        /// </summary>
        /// <param name="referencesService">The references service.</param>
        public IntermediatePartProgram(ReferencesService referencesService)
        {
            Validation.NotNull(referencesService, "referencesService");
            this.m_referencesService = referencesService;
            this.LineNumberStart = DefaultLineNumber;
            this.LineNumberIncrement = DefaultIncrement;
            this.m_programInstructions = new List<Instruction>();
            this.m_labels = new Dictionary<int, Label>();
        }

        /// <summary>
        /// Gets or sets a value indicating whether [display line numbers].
        /// </summary>
        /// <value><c>true</c> if [display line numbers]; otherwise, <c>false</c>.</value>
        public bool DisplayLineNumbers { get; set; }

        /// <summary>
        /// Gets the instructions.
        /// </summary>
        /// <value>The instructions.</value>
        public IList<Instruction> Instructions
        {
            get
            {
                return this.m_programInstructions;
            }
        }

        /// <summary>
        /// Gets the intermediate code.
        /// </summary>
        /// <value>The intermediate code.</value>
        public string IntermediateCode
        {
            get
            {
                StringBuilder sb = new StringBuilder();
                foreach (Instruction instruction in this.m_programInstructions)
                {
                    // Each instruction becomes one line ending in CRLF, whatever the controller's
                    // line ending.
                    sb.Append(instruction.ToIntermediateCode());
                    sb.Append(this.m_endOfStatement);
                }

                return sb.ToString();
            }
        }

        /// <summary>
        /// Gets or sets the line number increment.
        /// </summary>
        /// <value>The line number increment.</value>
        public int LineNumberIncrement { get; set; }

        /// <summary>
        /// Gets or sets the line number start.
        /// </summary>
        /// <value>The line number start.</value>
        public int LineNumberStart { get; set; }

        /// <summary>
        /// Adds the instruction.
        /// </summary>
        /// <param name="instruction">The instruction.</param>
        public void AddInstruction(Instruction instruction)
        {
            if (instruction == null)
            {
                // Null instructions are dropped silently.
                return;
            }

            // LineNumberStart serves as the next number to hand out, so it rises by the increment
            // on every add.
            instruction.LineNumber = this.LineNumberStart;
            this.LineNumberStart += this.LineNumberIncrement;
            // Line numbers can be forced on here but never turned off for an instruction that
            // already shows them.
            instruction.ShowLineNumber |= this.DisplayLineNumbers;

            Instruction previousInstruction = this.m_programInstructions.LastOrDefault();
            if (previousInstruction != null)
            {
                // Instructions are linked forward so each can reach its successor.
                previousInstruction.Next = instruction;
            }

            this.m_programInstructions.Add(instruction);
        }

        /// <summary>
        /// Translates the specified instruction set.
        /// </summary>
        /// <param name="instructionSet">The instruction set.</param>
        /// <returns>The translated intermediate code.</returns>
        public string Translate(InstructionSet instructionSet)
        {
            Validation.NotNull(instructionSet, "instructionSet");
            StringBuilder sb = new StringBuilder();
            
            
            // Output numbering restarts at 10 on every translation; e.g. an instruction giving two
            // lines with increment 10 numbers them 10 and 20, and the next starts at 30.
            int iLineNumber = 10;
            foreach (Instruction instruction in this.Instructions)
            {
                // The instruction's line number is set before conversion so a label maps to its
                // output line.
                instruction.LineNumber = iLineNumber;
                IEnumerable<string> lines = instruction.ConvertInstruction(instructionSet, this.m_referencesService);
                foreach (string line in lines)
                {
                    // Blank output lines are skipped and use no line number.
                    if (!string.IsNullOrWhiteSpace(line))
                    {
                        if (instruction.ShowLineNumber)
                        {
                            sb.Append(iLineNumber);
                            sb.Append(" ");
                        }

                        sb.Append(line);
                        sb.Append(instructionSet.EndOfLineFormat);
                        iLineNumber += this.LineNumberIncrement;
                    }
                }

               
            }

            return sb.ToString();
        }

        /// <summary>
        /// Creates the new adaptive label.
        /// </summary>
        /// <param name="name">Name of the adaptive label.</param>
        /// <exception cref="ParseException">Label already exists. Label:  + name</exception>
        /// <returns>Label</returns>
        public Label CreateNewLabel(string name)
        {
            Validation.StringNotEmptyOrNull(name, "name");
            name = name.Trim();
            // Label names are compared exactly after trimming, so case-only variants count as
            // different labels.
            if ((this.m_labelCount) > 0 &&
                this.m_labels.Values.Any(l => l.Name.Equals(name)))
            {
                throw new ParseException("Label already exists. Label: " + name);
            }
            this.m_labelCount++;
            // Label ids run 1, 2, 3 in creation order.
            var label = new Label(name, this.m_labelCount);
            this.m_labels.Add(this.m_labelCount, label);
            return label;
        }

        /// <summary>
        /// Creates the new variable.
        /// </summary>
        /// <param name="name">Name of the variable.</param>
        /// <returns>variable</returns>
        public Variable CreateNewVariable(string name)
        {
            // Variable numbers run 1, 2, 3 in creation order and nothing stops two variables
            // sharing a name here.
            this.m_variableCount++;
            return new Variable(this.m_variableCount, name);
        }
    }
}
