/*
 * Pairs an instruction with a Label and renders it as the label's Name, a colon, then the
 * instruction's intermediate code, always with line numbers shown.
 */
using System.Diagnostics.CodeAnalysis;
using System.Text;
using Meltazo.Calibration.Tamhini.IntermediateCode.Constructs;

namespace Meltazo.Calibration.Tamhini.IntermediateCode.Instructions
{
    public class LabelledInstruction : Instruction
    {
        private readonly Instruction m_instruction;

        [SuppressMessage("Microsoft.Usage", "CA2214:DoNotCallOverridableMethodsInConstructors")]
        [SuppressMessage("Microsoft.Design", "CA1062:Validate arguments of public methods", MessageId = "0")]
        public LabelledInstruction(Instruction instruction, Label label)
            : base(instruction.ExecutionCode, true)
        {
            m_instruction = instruction;
            Label = label;
            LineNumber = instruction.LineNumber;

            foreach (var arg in instruction.Arguments)
            {
                Arguments.Add(arg);
            }
        }

        /// <summary>
        /// Without a wrapped instruction, this object's own code and arguments are rendered, and
        /// LineNumber stays 0 until it is set.
        /// </summary>
        public LabelledInstruction(string executionCode, Label label) : base(executionCode, true)
        {
            Label = label;
            ShowLineNumber = true;
        }

        public Label Label { get; private set; }

        public override string ToIntermediateCode()
        {
            var sb = new StringBuilder();
            sb.Append(Label.Name);
            sb.Append(":");
            // For example, label L1 wrapping stop gives L1:stop.
            sb.Append(m_instruction != null ? m_instruction.ToIntermediateCode() : base.ToIntermediateCode());
            return sb.ToString();
        }
    }
}
