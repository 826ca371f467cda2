using System;
using Meltazo.Calibration.Valrevia.Model.Library;

namespace Meltazo.Calibration.Valrevia.Model.Maths
{
    /// <summary>
    /// Removes and restores linear trends in measured data.
    /// </summary>
    public class DataDetrender
    {
        #region Method for detrending
        /// <summary>
        /// Subtracts Computes the Y if from the given linear fit (m,c) ie. y= m*x + c. The x values are passed in independent. data array is the y values.
        /// It subtract the y = m * x + c from the original data (y values of data array).
        /// So here is just removing the linear slope and constant "d".
        /// </summary>
        public static void Detrend( double[] independent, double[] data, LinearTrend trend ) {
            // The argument checks run before any element is touched, so a rejected call leaves the
            // data array unchanged.
            if ( independent == null ) {
                throw new ArgumentNullException( "independent" );
            }
            if ( data == null ) {
                throw new ArgumentNullException( "data" );
            }
            if ( trend == null ) {
                throw new ArgumentNullException( "trend" );
            }
            if ( data.Length != independent.Length ) {
                throw new ArgumentException( "the independent and data arrays should be of the same size." );
            }
            // Works in place: data[i] becomes y - (Slope * x + Intercept). With Slope 2, Intercept
            // 1, x 3 and y 10 the stored value becomes 3.
            for ( int i = 0; i < data.Length; i++ ) {
                data[i] -= ( trend.Slope * independent[i] + trend.Intercept );
            }
        }
        /// <summary>
        /// Computes a linear fit using the endpoints from the independent and data array. Base upon this Fit the given
        /// data is detrended and unbiased to establish the noise in the measured data.
        /// </summary>
        public static LinearTrend DetrendByEndpoints( double[] independent, double[] data ) {
            if ( independent == null ) {
                throw new ArgumentNullException( "independent" );
            }
            if ( data == null ) {
                throw new ArgumentNullException( "data" );
            }
            if ( independent.Length != data.Length ) {
                throw new ArgumentException( "Both data arrays sent for detrending are not of same size." );
            }
            // The fit is taken before detrending, because detrending overwrites data; with the
            // original values gone the fit could not be computed afterwards.
            LinearTrend trend = EndpointFit( independent, data );
            Detrend( independent, data, trend );
            // The trend is returned so UndoDetrend can later add the same line back.
            return trend;
        }
        /// <summary>
        /// Computes the linear fit auing the leastsquare fit for the given set of data, detrends the data and return the linear trend.
        /// </summary>
        public static LinearTrend DetrendByLeastSquares( double[] independent, double[] data ) {
            if ( independent == null ) {
                throw new ArgumentNullException( "independent" );
            }
            if ( data == null ) {
                throw new ArgumentNullException( "data" );
            }
            if ( independent.Length != data.Length ) {
                throw new ArgumentException( "Both data arrays sent for DetrendByLeastSquares are not of same size." );
            }
            // Same order as DetrendByEndpoints: the line is fitted to the raw values and only then
            // subtracted.
            LinearTrend trend = LeastSquares( independent, data );
            Detrend( independent, data, trend );
            return trend;
        }
        #endregion

        #region Math Computation methods
        /// <summary>
        /// Computes the gradient and the Y-intercept from end points of the given data for a straightline.
        /// </summary>
        /// <param name="dataX">x values</param>
        /// <param name="dataY">y values</param>
        /// <returns>Returns the LinearTrend</returns>
        public static LinearTrend EndpointFit( double[] dataX, double[] dataY ) {
            // Validation runs first because the endpoints are read by index, and an empty array
            // would fail there.
            ValidateFittingData( dataX, dataY );
            double xmin = dataX[0];
            double xmax = dataX[dataX.Length - 1];
            double ymin = dataY[0];
            double ymax = dataY[dataY.Length - 1];
            // y = m * x + c
            double m = ( ymax - ymin ) / ( xmax - xmin );
            // The line passes through the last point, and through the first point whenever m is
            // finite, so detrending sets both endpoints to zero.
            double c = ymax - m * xmax;
            LinearTrend fit = new LinearTrend {
                Intercept = c,
                Slope = m
            };
            return fit;
        }
        /// <summary>
        /// Validates both parameters dataX and dataY for null reference and zero length and same lengths.
        /// </summary>
        public static void ValidateFittingData( double[] dataX, double[] dataY ) {
            if ( dataX == null ) {
                throw new ArgumentNullException( "dataX" );
            }
            if ( dataX.Length == 0 ) {
                throw new ArgumentException( "dataX is empty" );
            }
            if ( dataY == null ) {
                throw new ArgumentNullException( "dataY" );
            }
            if ( dataY.Length == 0 ) {
                throw new ArgumentException( "dataY is empty" );
            }
            // The lengths are compared only after both nulls are ruled out, so a null never
            // reaches the Length check.
            if ( dataX.Length != dataY.Length ) {
                throw new ArgumentException( "Both data arrays sent for EndpointFit are not of same size." );
            }
        }
        /// <summary>
        /// Computes the gradient and the Y-intercept from the least squares fit of the given data for a straight line.
        /// The least squares method is extensively used in a straight line and polynomial regression.
        /// The least square method is based on:
        /// slope = n * sum( xy )  sum( x ) * sum( y ) / n * sum( x2 ) - [sum( x )]2. (1) 
        /// sloper is the slope of the regression line. Sum( x ) represents the summation of values of x. Sum( y ) represents the summation of values of y, 
        /// sum( xy ) represents the summation of the value of xy and n represents the number of cases (known as ‘sample size'). 
        /// We can also find the y-intercept (passes through point (0, a)) by using  the least squares method. Here, y-intercept is calculated by
        /// intercept = sum( y ) - b * sum( x ) / n,  (2)
        /// where intercept is the y-intercept of the regression line and n represents the sample size.
        /// Note: The above formulae for slope and y-intercept are different forms of the same formulae.
        /// </summary>
        /// <param name="dataX">independent ie x- values</param>
        /// <param name="dataY">dependent ie y- values.</param>
        /// <returns>Returns the linear trend for the given data.</returns>
        public static LinearTrend LeastSquares( double[] dataX, double[] dataY ) {
            if ( dataX == null ) {
                throw new ArgumentNullException( "dataX" );
            }
            if ( dataY == null ) {
                throw new ArgumentNullException( "dataY" );
            }
            if ( dataX.Length != dataY.Length ) {
                throw new ArgumentException( "Both data arrays sent for detrending are not of same size." );
            }
            // Empty arrays are not rejected here; n = 0 makes every sum zero, so both results are
            // 0/0 = NaN.
            int n = dataY.Length;
            double sumX = 0;        // sum( x )
            double sumY = 0;        // sum( y )
            double sumXY = 0;
            double sumX2 = 0;
            double xi = 0, yi = 0;
            double denominator;
            for ( int i = 0; i < n; i++ ) {
                sumY += ( yi = dataY[i] );
                sumX += ( xi = dataX[i] );
                sumXY += xi * yi;
                sumX2 += xi * xi;
            }
            // This is the usual denominator with its sign flipped, and both numerators are flipped
            // too, so the signs cancel. For x {1, 2, 3} and y {2, 4, 6}: denominator = 36 - 42 =
            // -6, Slope = (72 - 84) / -6 = 2, Intercept = (84 - 84) / -6 = 0. All x values equal
            // gives a zero denominator and a non-finite result.
            denominator = sumX * sumX - n * sumX2;
            // y = m * x + c
            LinearTrend fit = new LinearTrend {
                Slope = ( sumX * sumY - n * sumXY ) / denominator,
                Intercept = ( sumX * sumXY - sumY * sumX2 ) / denominator
            };
            return fit;
        }
        #endregion

        #region Math Support functions
        /// <summary>
        /// ReAdd subtract the computed y ie. (m * x + c) based upon the Linear fit provided i.e. back adding the noise introduced any prior to its base level before
        /// the addition of 'm * x + c' is known as 'undo detrending the data'.
        /// </summary>
        /// <param name="independent">x values</param>
        /// <param name="data">y values as well as source and destination</param>
        /// <param name="trend">Linear fit trend</param>
        public static void UndoDetrend( double[] independent, double[] data, LinearTrend trend ) {
            if ( independent == null ) {
                throw new ArgumentNullException( "independent" );
            }
            if ( data == null ) {
                throw new ArgumentNullException( "data" );
            }
            if ( trend == null ) {
                throw new ArgumentNullException( "trend" );
            }
            if ( data.Length != independent.Length ) {
                throw new ArgumentException( "the independent and data arrays should be of the same size." );
            }
            // Exact inverse of Detrend with the same trend, apart from floating-point rounding, so
            // a Detrend then UndoDetrend round trip restores the data.
            for ( int i = 0; i < data.Length; i++ ) {
                data[i] += ( trend.Slope * independent[i] + trend.Intercept );
            }
        }
        /// <summary>
        /// Removes the intercept from known data
        /// </summary>
        private static void RemoveOffset( double[] data ) {
            // After the loop data[0] is zero and every other value is shifted by its original
            // size. An empty array throws on this index.
            double firstvalue = data[0];
            for ( int i = 0; i < data.Length; i++ ) {
                data[i] -= firstvalue;
            }
        }
        /// <summary>
        /// Removes the intercept from an already know intercept
        /// </summary>
        private static void RemoveOffset( double[] data, double offset ) {
            for ( int i = 0; i < data.Length; i++ ) {
                data[i] -= offset;
            }
        }
        /// <summary>
        /// Removes linear slope from known data
        /// </summary>
        private static void RemoveSlope( double[] data ) {
            // The difference is divided by Length, not Length - 1, and the array index is used as
            // x.
            double slope = ( data[data.Length - 1] - data[0] ) / data.Length;
            for ( int i = 0; i < data.Length; i++ ) {
                data[i] -= slope * i;
            }
        }
        /// <summary>
        /// Removes linear slope from known slope
        /// </summary>
        private static void RemoveSlope( double[] independent, double[] data, double slope ) {
            if ( independent == null ) {
                throw new ArgumentNullException( "independent" );
            }
            if ( data == null ) {
                throw new ArgumentNullException( "data" );
            }
            if ( data.Length != independent.Length ) {
                throw new ArgumentException( "the independent and data arrays should be of the same size." );
            }
            for ( int i = 0; i < data.Length; i++ ) {
                data[i] -= ( slope * independent[i] );
            }
        }
        #endregion
    }
}
