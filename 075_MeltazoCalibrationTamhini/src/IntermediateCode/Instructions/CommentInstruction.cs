namespace Meltazo.Calibration.Tamhini.IntermediateCode.Instructions
{
    using System.Linq;
    using System.Text;

    /// <summary>
    /// Comment Instruction.
    /// </summary>
    public class CommentInstruction : Instruction
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="CommentInstruction" /> class.
        /// </summary>
        /// <param name="commentText">The comment text.</param>
        public CommentInstruction(string commentText) : base("//")
        {
            // A null comment gives an instruction with no arguments, which prints as "// ".
            if (commentText != null)
            {
                this.Arguments.Add(commentText.Trim());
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

            sb.Append(" ");

            if(this.Arguments.Any()) 
            for (var i = 0; i < this.Arguments.Count; i++)
            {
                var arg = this.Arguments.ElementAt(i);
                // Arguments are joined with no separator between them.
                sb.Append(arg);
            }

            return sb.ToString();
        }
    }   
}
