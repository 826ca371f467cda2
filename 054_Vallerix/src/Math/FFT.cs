/*
 * Computes radix-2 complex Fourier transforms in place on separate real and imaginary arrays.
 * FFT2D copies each row, then each column, of a COMPLEX grid into scratch arrays, runs FFT1D on
 * them and writes the results back. FFT1D reorders its input by bit reversal, then runs m
 * butterfly stages.
 */
using System;

namespace Vallerix.Math
{
    public class FFT
    {
        /// <summary>
        /// Shifts value right, doubling c, until one or two leading bits remain; a leading 11
        /// rounds up and a lone 1 rounds down. For example 5 gives 4, 6 reaches 3 with c = 2 and
        /// gives 8, and 0 gives -1.
        /// </summary>
        public static int NearestPowerOfTwo(int value)
        {
            int c = 1;
            if (value == 0)
                return -1;
            while (true)
            {
                if (value == 1)
                    return c;
                else if (value == 3)
                    return (c * 4);
                value >>= 1;
                c *= 2;
            }
        }

        //this function calculates the FFT of the passed array
        public static Vallerix.Math.COMPLEX[,]
        FFT2D(Vallerix.Math.COMPLEX[,] c, int nx, int ny, int dir)
        {
            int i, j, m;
            double[] real;
            double[] img;
            // output is the same array as c, so the caller's grid is overwritten as well as
            // returned.
            Math.COMPLEX[,] output = c;


            //transform the rows
            real = new double[nx];
            img = new double[nx];
            for (j = 0; j < ny; j++)
            {
                for (i = 0; i < nx; i++)
                {
                    real[i] = c[i, j]._real;
                    img[i] = c[i, j]._imag;
                }
                // The log is truncated to an int, so nx should be a power of two; with nx = 6, m
                // is 2 and only the first 4 points of each row are transformed.
                m = (int)System.Math.Log(nx, 2);
                FFT1D(dir, m, ref real, ref img);
                for (i = 0; i < nx; i++)
                {
                    output[i, j]._real = real[i];
                    output[i, j]._imag = img[i];
                }
            }
            //transform the columns
            real = new double[ny];
            img = new double[ny];
            for (i = 0; i < nx; i++)
            {
                for (j = 0; j < ny; j++)
                {
                    real[j] = output[i, j]._real;
                    img[j] = output[i, j]._imag;
                }
                // Columns read the row results from output, so the two passes together form the 2D
                // transform.
                m = (int)System.Math.Log(ny, 2);
                FFT1D(dir, m, ref real, ref img);
                for (j = 0; j < ny; j++)
                {
                    output[i, j]._real = real[j];
                    output[i, j]._imag = img[j];
                }
            }
            return output;
        }

        //This computes an in-place complex-to-complex FFT
        //x and y are the real and imaginary arrays of 2^m points.
        //dir =  1 gives forward transform
        //dir = -1 gives reverse transform

        public static void
        FFT1D(int dir, int m, ref double[] real, ref double[] img)
        {
            long nn, i, i1, j, k, i2, l, l1, l2;
            double c1, c2, tx, ty, t1, t2, u1, u2, z;

            /* Calculate the number of points */
            nn = 1;
            for (i = 0; i < m; i++)
                nn *= 2;

            /* Do the bit reversal */
            i2 = nn >> 1;
            j = 0;
            for (i = 0; i < nn - 1; i++)
            {
                if (i < j)
                {
                    tx = real[i];
                    ty = img[i];
                    real[i] = real[j];
                    img[i] = img[j];
                    real[j] = tx;
                    img[j] = ty;
                }
                k = i2;
                while (k <= j)
                {
                    j -= k;
                    k >>= 1;
                }
                j += k;
            }
            /* Compute the FFT */
            c1 = -1.0;
            c2 = 0.0;
            l2 = 1;
            for (l = 0; l < m; l++)
            {
                l1 = l2;
                l2 <<= 1;
                u1 = 1.0;
                u2 = 0.0;
                // Each j fixes one twiddle (u1, u2) for every butterfly pair i, i + l1 spaced l2
                // apart, then rotates it by the stage step (c1, c2).
                for (j = 0; j < l1; j++)
                {
                    for (i = j; i < nn; i += l2)
                    {
                        i1 = i + l1;
                        t1 = u1 * real[i1] - u2 * img[i1];
                        t2 = u1 * img[i1] + u2 * real[i1];
                        real[i1] = real[i] - t1;
                        img[i1] = img[i] - t2;
                        real[i] += t1;
                        img[i] += t2;
                    }
                    z = u1 * c1 - u2 * c2;
                    u2 = u1 * c2 + u2 * c1;
                    u1 = z;
                }
                // Half-angle formulas halve the step for the next, twice as long stage, starting
                // from angle pi. Negating the sine for dir 1 gives (0, -1) at the second forward
                // stage.
                c2 = System.Math.Sqrt((1.0 - c1) / 2.0);
                if (dir == 1)
                    c2 = -c2;
                c1 = System.Math.Sqrt((1.0 + c1) / 2.0);
            }
            /* Scaling for forward transform */
            if (dir == 1)
            {
                for (i = 0; i < nn; i++)
                {
                    real[i] /= nn;
                    img[i] /= nn;
                }
            }
        }

    }
}
