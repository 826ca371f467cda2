namespace Meltazo.Calibration.Valrevia.Infrastructure.Entities
{
    using System;

    /// <summary>
    /// Represent an exception when invalid input passed.
    /// </summary>
    [Serializable]
    public class InvalidInputException : Exception
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="InvalidInputException"/> class.
        /// </summary>
        public InvalidInputException()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="InvalidInputException"/> class.
        /// </summary>
        /// <param name="msg">
        /// An exception message.
        /// </param>
        public InvalidInputException(string msg) : base(msg)
        {
        }
    }
}
