using System;
using System.Diagnostics.CodeAnalysis;
using System.Linq;
using System.Windows;
using System.Windows.Data;
using System.Windows.Controls;
using Microsoft.Practices.ServiceLocation;
using Meltazo.Calibration.Laser;
using Meltazo.Calibration.UnitService.Interface;
using Meltazo.Calibration.Jalvifen.Properties;
using Meltazo.Calibration.Devices.XM;
using Meltazo.UI.Icons.LCPD;

namespace Meltazo.Calibration.Jalvifen.Views.Converters
{
    /// <summary>
    /// This class is used to convert a culture text to an instance of <see cref="Meltazo.Calibration.UnitService.Interface.Measurement"/>
    /// </summary>
    public class CulturedTextToMeasurementConverter : IValueConverter
    {
        /// <summary>
        /// Converts a value.
        /// </summary>
        /// <param name="value">The value produced by the binding source.</param>
        /// <param name="targetType">The type of the binding target property.</param>
        /// <param name="parameter">The converter parameter to use.</param>
        /// <param name="culture">The culture to use in the converter.</param>
        /// <returns>
        /// A converted value. If the method returns null, the valid null value is used.
        /// </returns>
        public object Convert(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // value must be a Measurement, or the cast throws. The text comes from the
            // measurement's locale form, so the display unit can differ from the stored one.
            Measurement measurement = (Measurement)value;
            return measurement.ToLocale().ToString();
        }

        /// <summary>
        /// Converts a value.
        /// </summary>
        /// <param name="value">The value that is produced by the binding target.</param>
        /// <param name="targetType">The type to convert to.</param>
        /// <param name="parameter">The converter parameter to use.</param>
        /// <param name="culture">The culture to use in the converter.</param>
        /// <returns>
        /// A converted value. If the method returns null, the valid null value is used.
        /// </returns>
        public object ConvertBack(object value, Type targetType, object parameter, System.Globalization.CultureInfo culture)
        {
            // Anything other than a non-empty string leaves the source untouched, so clearing the
            // box never writes a value back.
            string text = value as string;
            if( string.IsNullOrEmpty( text ) )
            {
                return Binding.DoNothing;
            }

            double returnValue;
            // The overload without a format provider parses with the thread's current culture, not
            // the culture argument passed to this method.
            bool parsedSuccessfully = double.TryParse( text, out returnValue );

            if( parsedSuccessfully )
            {
                // The parameter decides which locale unit the number is in. It must be a non-null
                // string, because Equals is called on it directly.
                string converterParameter = parameter as string;
                IUnitService unitService = ServiceLocator.Current.GetInstance<IUnitService>();

                IUnit unit;
                if( converterParameter.Equals( "MaterialCoe" ) )
                {
                    unit = unitService.FindLocaleUnit( "UT_EXPANSION_COEFF" );
                }
                else if( converterParameter.Equals( "FixedMaterialTemperature" ) )
                {
                    unit = unitService.FindLocaleUnit( "UT_TEMPERATURE" );
                }
                else
                {
                    // An unrecognised parameter leaves the source unchanged instead of guessing a
                    // unit.
                    return Binding.DoNothing;
                }

                // Rounds to the unit's default precision before storing, so the source holds what
                // the screen can show. For example, 2.5 at precision 0 becomes 3, not the banker's
                // 2.
                returnValue = Math.Round( returnValue, unit.DefaultPrecision, MidpointRounding.AwayFromZero );
                return new Measurement( returnValue, unit );
            }

            // Unparseable text leaves the bound value as it was, so a half-typed entry does not
            // overwrite it.
            return Binding.DoNothing;
        }
    }

    /// <summary>
    /// Calculates the overlay opacity for the value threshold overlay control. This mimics the graph on external thermal compensation screens in Tamhini.
    /// </summary>
    public class ValueThresholdForegroundOverlayOpacityConverter : IMultiValueConverter
    {
        /// <summary>
        /// Converts values from bound properties into an opacity value for the ValueThresholdForegroundOverlay
        /// </summary>
        /// <param name="values">An array of values that have been bound to properties.</param>
        /// <param name="targetType">Not used.</param>
        /// <param name="parameter">Not used.</param>
        /// <param name="culture">Not used.</param>
        /// <returns>An opacity value for the <see cref="Meltazo.Calibration.Jalvifen.Views.ValueThresholdForegroundOverlay.Opacity"/> property.</returns>
        public object Convert( object[] values, Type targetType, object parameter, System.Globalization.CultureInfo culture )
        {
            // Exactly seven bound values are required, in the order listed below. Any other count
            // yields null rather than an opacity.
            if( values == null || values.Length != 7 )
            {
                return null;
            }

            //Minimum, MinimuBound, MaximumBound, Maximum, Setpont, StatusHi, StatusLo
            double minimum = (double)values[0];
            double minimumBound = (double)values[1];
            double maximumBound = (double)values[2];
            double maximum = (double)values[3];
            double setpoint = (double)values[4];
            double statusHi = (double)values[5];
            double statusLo = (double)values[6];

            //Positive opacity (top half)
            if( statusLo <= maximumBound && statusLo > 0d )
            {
                // Above zero the fade is scaled by maximumBound. With maximumBound 10 and statusLo
                // 8: 0.75 - 2 * |(8 - 10) / 10| = 0.35. At statusLo 10 the result peaks at 0.75.
                // Values further below the bound go under zero, e.g. statusLo 5 gives -0.25.
                double maxScale = maximumBound;
                return 0.75d - 2.0d * Math.Abs( ( statusLo - maximumBound ) / maxScale );
            }

            //Negative opacity (bottom half)
            if( statusLo >= minimum && statusLo < 0d )
            {
                // Below zero the fade is scaled by minimum. With minimum -10 and statusLo -8: (-8
                // - -10) / -10 = -0.2, and 0.75 - 2 * 0.2 = 0.35.
                double minScale = minimum;     //Due to double negs its going to be positive
                return 0.75d - 2.0d * Math.Abs( ( statusLo - minimum ) / minScale );
            }
            // statusLo of exactly zero, or outside both ranges, gives a fully transparent overlay.
            return 0d;
        }

        /// <summary>
        /// This method is not supported - this is a one-way binding.
        /// </summary>
        /// <param name="value">Not used.</param>
        /// <param name="targetTypes">Not used.</param>
        /// <param name="parameter">Not used.</param>
        /// <param name="culture">Not used.</param>
        /// <returns>Never returns.</returns>
        /// <exception cref="NotSupportedException">This method is not supported - this is a one-way binding.</exception>
        public object[] ConvertBack( object value, Type[] targetTypes, object parameter, System.Globalization.CultureInfo culture )
        {
            throw new NotSupportedException();
        }
    }

    /// <summary>
    /// Support converter for the XL Beam Status Control on the About page
    /// </summary>
    [SuppressMessage( "Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Multi" )]
    public class XLStatusMultiConverter : IMultiValueConverter
    {
        /// <summary>
        /// That when given a connection and laser error flags, this works out what status string needs applying to the UI.
        /// </summary>
        /// <param name="values">Values that are produced by the binding source.</param>
        /// <param name="targetType">The type of the binding target property.</param>
        /// <param name="parameter">The converter parameter to use.</param>
        /// <param name="culture">The culture to use in the converter.</param>
        /// <returns>A converted value. If the method returns null, the valid null value is used.</returns>
        public object Convert( object[] values, Type targetType, object parameter, System.Globalization.CultureInfo culture )
        {
            // A null array throws here, unlike the sibling converters that return null. values[0]
            // must be a ConnectionStatus and values[1] a LaserErrorStatus.
            if( values == null ) throw new ArgumentNullException( "values" );

            ConnectionStatus connectionStatus = (ConnectionStatus)values[0];
            LaserErrorStatus laserStatus = (LaserErrorStatus)values[1];
            string status = string.Empty;

            // A connection state not listed here falls through with an empty string, the same as a
            // firmware update.
            switch( connectionStatus )
            {
                case ConnectionStatus.Attached:
                    // Laser flags are consulted only while attached. A detached or faulty unit
                    // shows its connection text whatever the flags say.
                    status = GetLaserStatus( laserStatus );
                    break;

                case ConnectionStatus.Faulty:
                    status = Resources.ConnectionStatus_Faulty;
                    break;

                case ConnectionStatus.Detached:
                    status = Resources.ConnectionStatus_Detached;
                    break;

                case ConnectionStatus.FirmwareUpdating:
                    // A firmware update shows no status text at all.
                    status = string.Empty;
                    break;
            }
            return status;
        }

        /// <summary>
        /// Given a mixed bag of beam/laser erros and warnings, this method works out the most appropriate message to dispaly to the user.
        /// </summary>
        /// <param name="laserStatus">The laser error flags.</param>
        /// <returns>The status message to display.</returns>
        private static string GetLaserStatus( LaserErrorStatus laserStatus )
        {
            // By the time we get here, the error/warning tests are all done and dusted.
            // We just need to decide what to display on the screen now.

            // Our logic is basically, if any error flag is set, we just report the first 
            // error from the highest to the lowest priority.  If no error flags are set, then we 
            // do the same for warnings.  We work this out by testing all the flags in the priority 
            // order until we get a match; two warnings are always less severe than one error, hence 
            // the implementation detail that we never try to show the warnings if an error is present.

            if( laserStatus.HasFlag( LaserErrorStatus.DataLoss ) )
            {
                // The order of these checks is the priority order. Only the first matching flag is
                // reported, so moving a block changes which message wins when several flags are
                // set.
                return Resources.LaserStatus_DataLoss;
            }
            if( laserStatus.HasFlag( LaserErrorStatus.CommsError ) )
            {
                return Resources.LaserStatus_CommsError;
            }
            if( laserStatus.HasFlag( LaserErrorStatus.PreheatStabilisation ) )
            {
                return Resources.LaserStatus_Preheat;
            }
            if( laserStatus.HasFlag( LaserErrorStatus.BeamBlocked ) )
            {
                return Resources.LaserStatus_BeamLoss;
            }
            if( laserStatus.HasFlag( LaserErrorStatus.MaxSpeedExceeded ) )
            {
                return Resources.LaserStatus_Overspeed;
            }
            if( laserStatus.HasFlag( LaserErrorStatus.BufferOverflow ) )
            {
                return Resources.LaserStatus_Overflow;
            }
            if( laserStatus.HasFlag( LaserErrorStatus.VeryLowSignal ) )
            {
                return Resources.LaserStatus_Unstable;
            }
            if( laserStatus.HasFlag( LaserErrorStatus.LaserBeamWarning ) )
            {
                return Resources.LaserStatus_BeamLow;
            }
            if( laserStatus.HasFlag( LaserErrorStatus.LaserInCavitation ) )
            {
                return Resources.LaserStatus_Staturation;
            }
            if( laserStatus.HasFlag( LaserErrorStatus.ServoError ) )
            {
                return Resources.LaserStatus_NotAvailable;
            }
            // Reached only when none of the tested flags is set. Flags not tested above still read
            // as Ok.
            return Resources.LaserStatus_Ok;

        }

        /// <summary>
        /// This method is not supported - this is a one-way binding.
        /// </summary>
        /// <param name="value">Not used.</param>
        /// <param name="targetTypes">Not used.</param>
        /// <param name="parameter">Not used.</param>
        /// <param name="culture">Not used.</param>
        /// <returns>Never returns.</returns>
        /// <exception cref="NotSupportedException">This method is not supported - this is a one-way binding.</exception>
        public object[] ConvertBack( object value, Type[] targetTypes, object parameter, System.Globalization.CultureInfo culture )
        {
            throw new NotSupportedException();
        }
    }
}
