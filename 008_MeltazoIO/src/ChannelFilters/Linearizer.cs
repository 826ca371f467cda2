/*
 * Maps each input through a polynomial whose coefficients are given in ascending power order. The
 * constructor stores them reversed, Process evaluates them by Horner's rule, and Coefficients
 * exposes the caller's order read-only.
 */
using System;
using System.Collections.Generic;
using System.Diagnostics;

namespace Meltazo.IO.ChannelFilters
{
    /// <summary>
    /// Class Linearizer
    /// </summary>
    public sealed class Linearizer : ChannelFilter
    {
        private readonly double[] m_coefficients;
        private IList<double> m_readOnlyCoefficients;

        /// <summary>
        /// Initializes a new instance of the <see cref="Linearizer" /> class.
        /// </summary>
        /// <param name="coefficients">The coefficients.</param>
        /// <exception cref="System.ArgumentNullException"></exception>
        /// <exception cref="System.ArgumentOutOfRangeException"></exception>
        public Linearizer(IEnumerable<double> coefficients)
        {
            if (coefficients == null)
            {
                throw new ArgumentNullException("coefficients");
            }

            var temp = new List<double>(coefficients);

            if (temp.Count <= 0)
            {
                throw new ArgumentOutOfRangeException("coefficients.Count");
            }

            this.m_readOnlyCoefficients = temp.AsReadOnly();
            this.m_coefficients = temp.ToArray();

            // Reversing puts the highest-power coefficient first for Horner's rule. The read-only
            // view wraps the separate list, so it keeps the original order.
            Array.Reverse(this.m_coefficients);
        }

        public override double Process (double value)
        {
            var result = this.m_coefficients[0];
            // With one coefficient the loop never runs, and the constant is returned for any
            // input. Example: coefficients {1, 2, 3} and value 2 give 3, then 8, then 17, which is
            // 1 + 2·2 + 3·4.
            for (var i = 1; i < this.m_coefficients.Length; i++)
            {
                result = (result * value) + this.m_coefficients[i];
            }

            return result;
        }

        /// <summary>
        /// Gets the coefficients.
        /// </summary>
        /// <value>The coefficients.</value>
        public IList<double> Coefficients
        {
            get
            {
                return this.m_readOnlyCoefficients;
            }
        }
    }
}
