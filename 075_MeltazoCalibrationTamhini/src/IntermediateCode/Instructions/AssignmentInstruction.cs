namespace Meltazo.Calibration.Tamhini.IntermediateCode.Instructions
{
    using System;
    using Constructs;

    /// <summary>
    /// Represents an assignment instruction.
    /// </summary>
    public class AssignmentInstruction : Instruction
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="AssignmentInstruction" /> class.
        /// </summary>
        /// <param name="variable">The variable.</param>
        /// <param name="value">The value.</param>
        /// <exception cref="System.ArgumentNullException">variable</exception>
        public AssignmentInstruction(Variable variable, int value)
            : base("assign")
        {
            if (variable == null)
            {
                throw new ArgumentNullException("variable");
            }

            // The variable always comes first and the integer value second.
            this.Arguments.Add(variable);
            this.Arguments.Add(value);
        }
    }
}
