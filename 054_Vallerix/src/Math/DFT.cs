using System;

namespace Vallerix.Math
{
    /// <summary>
    /// Direct O(m²) transform. x1 and y1 need at least m elements, and the result replaces their
    /// contents. dir 1 scales by 1/m; any other value leaves the result unscaled. Always returns
    /// true.
    /// </summary>
    public class DFT
    {
        /// <summary>
        /// Performs a one dimensional DFT on a provided set of data and overwrites the original data with the result.
        /// </summary>
        /// <param name="m">Nuber of points in x1.</param>
        /// <param name="x1">Array of doubles representing the real components of the data.</param>
        /// <param name="y1">Array of doubles representing the imaginary components of the data.</param>
        public static bool DFT1D(int dir, int m, ref double[] x1, ref double[] y1)
        {
            long i, j;
            double c, a, b;
            // Scratch arrays are needed because every output term reads all of the input, so
            // writing into x1 and y1 early would corrupt later terms.
            double[] x = new double[m];
            double[] y = new double[m];

            for (i = 0; i < m; i++)
            {
                x[i] = y[i] = 0;
                c = -dir * 2 * System.Math.PI * i / m;
                for (j = 0; j < m; j++)
                {
                    a = System.Math.Cos(j * c);
                    b = System.Math.Sin(j * c);
                    x[i] += (x1[j] * a - y1[j] * b);
                    y[i] += (x1[j] * b + y1[j] * a);
                }
            }
            if (dir == 1)
            {
                for (i = 0; i < m; i++)
                {
                    x1[i] = x[i] / m;
                    y1[i] = y[i] / m;
                }
            }
            else
            {
                for (i = 0; i < m; i++)
                {
                    x1[i] = x[i];
                    y1[i] = y[i];
                }
            }
            return true;
        }
    }
}
