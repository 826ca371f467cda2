namespace Meltazo.Calibration.Tamhini.Parser
{
    using System;
    using System.Runtime.Serialization;

    /// <summary>
    /// Exception for Instruction format issues.
    /// </summary>
    [Serializable]
    public class InstructionFormatException : Exception
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="InstructionFormatException"/> class.
        /// </summary>
        public InstructionFormatException() : base() { }

        /// <summary>
        /// Initializes a new instance of the <see cref="InstructionFormatException"/> class.
        /// </summary>
        /// <param name="message">The message.</param>
        public InstructionFormatException(string message) : base(message) { }

        /// <summary>
        /// Initializes a new instance of the <see cref="InstructionFormatException" /> class.
        /// </summary>
        /// <param name="message">The message.</param>
        /// <param name="innerException">The inner exception.</param>
        public InstructionFormatException(string message, Exception innerException)
            : base(message, innerException)
        { }

        /// <summary>
        /// Initializes a new instance of the <see cref="InstructionFormatException" /> class.
        /// </summary>
        /// <param name="instructionName">Name of the instruction.</param>
        /// <param name="message">The message.</param>
        public InstructionFormatException(string instructionName, string message): base (message)
        {
            // Only this constructor sets InstructionName; every other constructor leaves it null,
            // so handlers must allow for a missing name.
            this.InstructionName = instructionName;
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="InstructionFormatException" /> class.
        /// </summary>
        /// <param name="info">Represents the class with the serialized data.</param>
        /// <param name="context">Streaming context.</param>
        protected InstructionFormatException(SerializationInfo info, StreamingContext context): base(info, context) { }

        /// <summary>
        /// Gets or sets the name of the instruction.
        /// </summary>
        /// <value>The name of the instruction.</value>
        public string InstructionName { get; set; }
    }
}
