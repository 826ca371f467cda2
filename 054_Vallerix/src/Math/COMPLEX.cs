using System;

namespace Vallerix.Math
{
    /// <summary>
    /// Fields are public and mutable, so FFT2D writes results straight into the array elements.
    /// </summary>
    public struct COMPLEX
    {
        public double _real;
        public double _imag;

        public COMPLEX(double r, double i)
        {
            _real = r;
            _imag = i;
        }

        //Computes the magnitude of the complex number.
        public System.Single Magnitude()
        {
            // Result is narrowed to single precision.
            return (System.Single)System.Math.Sqrt(_real * _real + _imag * _imag);
        }

        //Computes the phase of the complex number
        public System.Single Phase()
        {
            return (System.Single)System.Math.Atan2(_imag, _real);
        }
    };
}
