namespace Meltazo.Calibration.Valrevia.Infrastructure.Entities
{
    using System;

    /// <summary>
    /// Represent an exception if failed to parse the file.
    /// </summary>
    [Serializable]
    public class FileParseException : Exception
    {
        /// <summary>
        /// Initializes a new instance of the <see cref="FileParseException"/> class.
        /// </summary>
        public FileParseException()
        {
        }

        /// <summary>
        /// Initializes a new instance of the <see cref="FileParseException"/> class.
        /// </summary>
        /// <param name="msg">
        /// An exception message.
        /// </param>
        public FileParseException(string msg) : base(msg)
        {
        }
    }
}
