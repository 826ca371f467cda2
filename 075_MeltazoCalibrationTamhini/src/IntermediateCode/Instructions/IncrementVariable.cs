namespace Meltazo.Calibration.Tamhini.IntermediateCode.Instructions
{
    using System;
    using Constructs;

    /// <summary>
    /// Represents an increment variable instruction.
    /// </summary>
    public class IncrementVariable : Instruction
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="IncrementVariable" /> class.
        /// </summary>
        /// <param name="variable">The variable.</param>
        /// <param name="value">The value.</param>
        /// <exception cref="System.ArgumentNullException">variable</exception>
        public IncrementVariable(Variable variable, int value)
            : base("increment_variable")
        {
            // The variable always comes first and the increment second.
            if (variable == null)
            {
                throw new ArgumentNullException("variable");
            }

            this.Arguments.Add(variable);
            this.Arguments.Add(value);
        }
    }
}
