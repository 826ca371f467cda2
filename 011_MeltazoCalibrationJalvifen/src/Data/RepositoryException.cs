/*
 * Defines the repository exception type with the usual message and inner-exception constructors.
 * Its protected serialization constructor lets the [Serializable] exception be rebuilt from
 * SerializationInfo.
 */
using System;
using System.Runtime.Serialization;

namespace Meltazo.Calibration.Jalvifen.Data
{
    [Serializable]
    public class RepositoryException : Exception
    {
        public RepositoryException()
        {
        }

        public RepositoryException(string message) : base(message)
        {
        }

        public RepositoryException(string message, Exception inner) : base(message, inner)
        {
        }

        protected RepositoryException(SerializationInfo info, StreamingContext context) : base(info, context)
        {
        }
    }
}
