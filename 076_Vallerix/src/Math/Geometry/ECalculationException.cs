/*
 * Exception that carries a numeric calculation error code along with its message and exposes it
 * read-only.
 */
using System;

namespace Vallerix.Math.Geometry
{
    internal class ECalculationException : Exception
    {
        private int FCalculationError;

        public ECalculationException(string msg, int calculationError)
            : base(msg)
        {
            this.FCalculationError = calculationError;
        }

        public int CalculationError
        {
            get { return FCalculationError; }
        }
    }
}
