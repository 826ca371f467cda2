namespace Meltazo.Calibration.Tamhini.IntermediateCode.Instructions
{
    using Constructs;

    /// <summary>
    /// Conditional jump instruction.
    /// </summary>
    public class ConditionalJump : Instruction
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="ConditionalJump" /> class.
        /// </summary>
        /// <param name="executionCode">The base execution code.</param>
        /// <param name="varA">The first check variable.</param>
        /// <param name="varB">The second check variable.</param>
        /// <param name="target">The label target.</param>
        public ConditionalJump(string executionCode, Variable varA, Variable varB, Label target) : base(executionCode)
        {
            Validation.NotNull(varA, "varA");
            Validation.NotNull(varB, "varB");
            Validation.NotNull(target, "target");
            // The order is first variable, second variable, then target label.
            this.Arguments.Add(varA);
            this.Arguments.Add(varB);
            this.Arguments.Add(target);
        }
    }   
}
