namespace Meltazo.Calibration.Tamhini.IntermediateCode.Instructions
{
    using System;
    using System.Text;

    using Constructs;

    /// <summary>
    /// Create Label Instruction.
    /// </summary>
    public class CreateLabelInstruction : Instruction
    {
        private int m_lineNumber;

        /// <summary>
        /// Initializes a new instance of the <see cref="CreateLabelInstruction" /> class.
        /// </summary>
        /// <param name="label">The label.</param>
        /// <param name="comment">The comment.</param>
        /// <exception cref="System.ArgumentNullException">label</exception>
        public CreateLabelInstruction(Label label, string comment) : base("create_label")
        {
            Validation.NotNull(label, "label");
            // Slot 0 holds the line number and is rewritten whenever LineNumber is set, so the
            // other slots must stay after it.
            this.Arguments.Add(this.LineNumber);
            this.Arguments.Add(label.Name);
            this.Arguments.Add(comment);
            // The order is line number, name, comment, then label id.
            this.Arguments.Add(label.Id);
        }

        /// <summary>
        /// Gets or sets the line number.
        /// </summary>
        /// <value>The line number.</value>
        public override sealed int LineNumber
        {
            get
            {
                return this.m_lineNumber;
            }

            set
            {
                this.m_lineNumber = value;
                this.Arguments[0] = value;
            }
        }

        /// <summary>
        /// Intermediate code version of the instruction.
        /// </summary>
        /// <returns>
        /// The instruction in intermediate code format.
        /// </returns>
        public override string ToIntermediateCode()
        {
            StringBuilder sb = new StringBuilder();
            sb.Append(this.ExecutionCode);
            sb.Append("(");
            // Only the name and comment are written back; the line number and id are not part of
            // the intermediate form.
            sb.Append(this.Arguments[1]);
            sb.Append(", \"");
            sb.Append(this.Arguments[2]);
            sb.Append("\")");
            return sb.ToString();
        }
    }
}
