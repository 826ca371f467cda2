using System;
using System.Text;
using System.Windows.Data;
using System.Windows.Controls;
using Meltazo.Calibration.Devices.XM;
using Meltazo.Calibration.UnitService.Interface;
using System.Diagnostics.CodeAnalysis;
using Meltazo.Calibration.Jalvifen.Properties;
using Meltazo.UI.Icons.LCPD;

namespace Meltazo.Calibration.Jalvifen.Views.Converters.XM60
{
    /// <summary>
    /// An IMultiValueConverter class that converts the connection and launch status of the XM-60 into a tool-tip status string
    /// </summary>
    [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Multi")]
    public class XM60LaunchStatusToolTipMultiConverter : System.Windows.Data.IMultiValueConverter
    {
        /// <summary>
        /// Only launch flags inside this mask produce tool-tip text. A launch status with no bits
        /// in the mask reports Ok.
        /// </summary>
        private const int LaunchErrorMask = 37103;

        /// <summary>
        /// Converts the values of 3 properties - <see cref="ConnectionStatus"/>,<see cref="LaunchStatus"/>,<see cref="ReceiverStatus"/> into a XM60 status string
        /// </summary>
        /// <param name="values">An array of <see cref="ConnectionStatus"/>,<see cref="LaunchStatus"/>,<see cref="ReceiverStatus"/> objects to convert.</param>
        /// <param name="targetType">Not used.</param>
        /// <param name="parameter">Not used.</param>
        /// <param name="culture">Not used.</param>
        /// <returns>The status string for the tool-tip.</returns>
        public object Convert( object[] values, Type targetType, object parameter, System.Globalization.CultureInfo culture )
        {
            if( values == null )
            {
                return null;
            }

            // Exactly three values are required: connection, launch and receiver status, in that
            // order.
            if( values.Length != 3 )
            {
                return null;
            }

            ConnectionStatus  connectionStatus = (ConnectionStatus)values[0];
            LaunchStatus launchStatus = (LaunchStatus)values[1];
            // receiverStatus is read but does not affect the tool-tip text.
            ReceiverStatus receiverStatus = (ReceiverStatus)values[2];

            if( connectionStatus == ConnectionStatus.Faulty || connectionStatus == ConnectionStatus.Detached )
            {
                // For these two states the enum name itself is returned, so this text is not taken
                // from the localized resources.
                return connectionStatus.ToString();
            }
            else if( connectionStatus == ConnectionStatus.FirmwareUpdating )
            {
                // A firmware update gives an empty tool-tip, and the Ok fallback below is never
                // reached for it.
                return "";
            }

            String returnStatus = "";

            if( ( ( int )launchStatus & LaunchErrorMask ) != 0)
            {
                // Masked bits can be set without matching any flag tested in
                // LaunchStatusToolTipString. In that case the string is empty and the Ok fallback
                // below is used.
                returnStatus += LaunchStatusToolTipString( launchStatus );
            }

            if (string.IsNullOrEmpty(returnStatus))
            {
                returnStatus = Resources.LaserStatus_Ok;
            }

            return returnStatus;
        }

        /// <summary>
        /// Forms the nessecary tool-tip string for the given launch status.
        /// </summary>
        /// <param name="status"><see cref="LaunchStatus"/> status object that we need to reflect.</param>
        /// <returns>Tool-tip string that reflects the value o.</returns>
        private static string LaunchStatusToolTipString(LaunchStatus status)
        {
            // Unlike the priority pick in XLStatusMultiConverter, every set flag adds its own line
            // here, in the order tested.
            StringBuilder message = new StringBuilder();
            if( status.HasFlag( LaunchStatus.LaserError ) )
            {
                message.AppendLine( Resources.XM60Status_LaunchLaserError );
            }

            if( status.HasFlag( LaunchStatus.LaserDiodeTripped ) )
            {
                message.AppendLine( Resources.XM60Status_LaunchDiodeTripped );
            }

            if( status.HasFlag( LaunchStatus.PreheatStabilisation ) )
            {
                message.AppendLine( Resources.XM60Status_LaunchPreheat );
            }

            if( status.HasFlag( LaunchStatus.VeryLowSignal ) )
            {
                message.AppendLine( Resources.XM60Status_LaunchUnstable );
            }

            if( status.HasFlag( LaunchStatus.BeamBlocked ) )
            {
                message.AppendLine( Resources.XM60Status_LaunchBeamBreak );
            }

            if( status.HasFlag( LaunchStatus.MaxSpeedExceeded ) )
            {
                message.AppendLine( Resources.XM60Status_LaunchOverspeed );
            }

            // The DataLoss flag maps to the buffer-overflow text.
            if( status.HasFlag( LaunchStatus.DataLoss ) )
            {
                message.AppendLine( Resources.XM60Status_LaunchBufferOverflow );
            }

            // The CommsError flag maps to the bad-checksum text.
            if( status.HasFlag( LaunchStatus.CommsError ) )
            {
                message.AppendLine( Resources.XM60Status_LaunchBadChecksum );
            }          

            if( status.HasFlag( LaunchStatus.LaserBeamLow ) )
            {
                message.AppendLine( Resources.LaserStatus_BeamLow );
            }

            // Trim drops the line break after the last entry. When no flag matched, the result is
            // empty.
            return message.ToString().Trim();
        }

        /// <summary>
        /// Not supported - this is a one-way binding.
        /// </summary>
        /// <param name="value">Not used.</param>
        /// <param name="targetTypes">Not used.</param>
        /// <param name="parameter">Not used.</param>
        /// <param name="culture">Not used.</param>
        /// <returns>Always null.</returns>
        public object[] ConvertBack( object value, Type[] targetTypes, object parameter, System.Globalization.CultureInfo culture )
        {
            // Returns null instead of throwing, unlike the other converters here, so a two-way
            // binding would fail quietly.
            return null;
        }
    }

    /// <summary>
    /// Converts a <see cref="Measurement"/> and a display flag into a formatted reading string
    /// </summary>
    [SuppressMessage( "Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Multi" )]
    public class MeasurementQuantityMultiConverter : IMultiValueConverter
    {
        /// <summary>
        /// Converts a <see cref="Measurement"/> object into a string value for display
        /// </summary>
        /// <param name="values">A <see cref="Measurement"/> and a flag telling whether the value is shown</param>
        /// <returns>The reading as a string, or a dashed placeholder.</returns>
        public object Convert( object[] values, Type targetType, object parameter, System.Globalization.CultureInfo culture )
        {
            if( values == null )
            {
                // A null array leaves the target unchanged. The array length is not checked, so it
                // needs at least two entries, a Measurement then a bool.
                return Binding.DoNothing;
            }

            Measurement reading = (Measurement)values[0];
            bool alwaysShow = (bool)values[1];

            Measurement measurement = reading;
            // Measurement.Null leaves the target unchanged rather than showing dashes.
            if( measurement.Equals( Measurement.Null ) )
            {
                return Binding.DoNothing;
            }

            //Check NaN
            if( double.IsNaN( measurement.Quantity ) || !alwaysShow )
            {
                return FormatAsNullString( measurement );
            }
            return measurement.ToString();
        }

        /// <summary>
        /// Builds "--", the current culture's decimal separator, then one dash per digit of
        /// resolution. Resolution 3 under a "." culture gives "--.---". Resolution 0 or less gives
        /// "--." only.
        /// </summary>
        private static string FormatAsNullString( Measurement reading )
        {
            StringBuilder builderStandard = new StringBuilder( "--" );
            builderStandard.Append( System.Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator );

            for( int i = 0; i < reading.Resolution; i++ )
            {
                builderStandard.Append( "-" );
            }
            return builderStandard.ToString();
        }

        /// <summary>
        /// Not supported.  A one-way binding.
        /// </summary>
        /// <param name="value">Not used.</param>
        /// <param name="targetTypes">Not used.</param>
        /// <param name="parameter">Not used.</param>
        /// <param name="culture">Not used.</param>
        /// <returns>Never returns.</returns>
        /// <exception cref="NotSupportedException">There is no way to convert back a formatted reading.</exception>
        public object[] ConvertBack( object value, Type[] targetTypes, object parameter, System.Globalization.CultureInfo culture )
        {
            throw new NotSupportedException();
        }
    }


    /// <summary>
    /// Converts <see cref="ReceiverStatus"/> battery level flag into a battery framework control that reflects the battery level.
    /// </summary>
    public class XM60BatteryStatusConverter : IValueConverter
    {
        /// <summary>
        /// Each converter instance creates its icons once and returns the same Viewbox every time.
        /// A WPF element can have only one visual parent, so one instance should feed only one
        /// place on screen at a time.
        /// </summary>
        private readonly Viewbox EmptyIcon = new BatteryEmpty();
        private readonly Viewbox LowIcon = new BatteryLow();
        private readonly Viewbox FullIcon = new BatteryFull();

        /// <summary>
        /// Converts a <see cref="ReceiverStatus"/> battery status flag into a battery icon.
        /// </summary>
        /// <param name="value">A <see cref="ReceiverStatus"/> to convert.</param>
        /// <param name="targetType">Not used.</param>
        /// <param name="parameter">Not used.</param>
        /// <param name="culture">Not used.</param>
        /// <returns><see cref="Viewbox"/> representing the current battery icon.</returns>
        public object Convert( object value, Type targetType, object parameter, System.Globalization.CultureInfo culture )
        {
            if( value == null )
            {
                return null;
            }

            // Anything that is not a boxed ReceiverStatus gives no icon instead of throwing.
            if( !( value is ReceiverStatus ) )
            {
                return null;
            }

            ReceiverStatus state = (ReceiverStatus)value;

            // Critical is tested before warning, so the empty icon wins when both flags are set.
            if( state.HasFlag( ReceiverStatus.BatteryCritical ) )
            {
                return EmptyIcon;
            }
            if( state.HasFlag( ReceiverStatus.BatteryWarning ) )
            {
                return LowIcon;
            }

            // With neither battery flag set the battery is shown as full.
            return FullIcon;
        }

        /// <summary>
        /// Not supported.  A one-way binding.
        /// </summary>
        /// <param name="value">Not used.</param>
        /// <param name="targetType">Not used.</param>
        /// <param name="parameter">Not used.</param>
        /// <param name="culture">Not used.</param>
        /// <returns>Never returns.</returns>
        /// <exception cref="NotSupportedException">There is no way to convert back a battery icon.</exception>
        public object ConvertBack( object value, Type targetType, object parameter, System.Globalization.CultureInfo culture )
        {
            throw new NotSupportedException();
        }
    }

    /// <summary>
    /// Converts <see cref="ReceiverStatus"/> and <see cref="ConnectionStatus"/> enum value into a status light framework control that reflects the status.
    /// </summary>
    public class XM60ConnectionStatusConverter : IMultiValueConverter
    {
        /// <summary>
        /// Any receiver bit inside this mask turns an attached unit's light from green to blue.
        /// </summary>
        private const int ReceiverErrorMask = 1933314;

        private readonly Viewbox FaultyIcon = new ConnectionStatusRed();
        private readonly Viewbox OkIcon = new ConnectionStatusGreen();
        private readonly Viewbox ConnectionStatusIcon = new ConnectionStatusWhite();
        private readonly Viewbox ReadyIcon = new ConnectionStatusBlue();

        /// <summary>
        /// Converts <see cref="ReceiverStatus"/> and <see cref="ConnectionStatus"/> enum value into a status light framework control that reflects the status.
        /// </summary>
        /// <param name="values">A ConnectionStatus, a LaunchStatus and a ReceiverStatus to convert.</param>
        /// <param name="targetType">Not used.</param>
        /// <param name="parameter">Not used.</param>
        /// <param name="culture">Not used.</param>
        /// <returns><see cref="Viewbox"/> representing the current status light.</returns>
        public object Convert( object[] values, Type targetType, object parameter, System.Globalization.CultureInfo culture )
        {
            // At least three values are needed. Any beyond the third are ignored.
            if( values == null || values.Length < 3 )
            {
                return null;
            }

            var connectionStatus = (ConnectionStatus)values[0];
            var launchStatus = (LaunchStatus)values[1];
            var receiverStatus = (ReceiverStatus)values[2];

            // FirmwareUpdating and Detached both fall to the default branch.
            switch( connectionStatus )
            {
                case ConnectionStatus.Faulty:
                    return FaultyIcon;

                case ConnectionStatus.Attached:
                    // This is an exact comparison, not HasFlag. A tripped diode combined with any
                    // other launch flag does not turn the light red.
                    if( launchStatus == LaunchStatus.LaserDiodeTripped )
                    {
                        return FaultyIcon;
                    }

                    // No masked receiver bits gives the green Ok light. Any masked bit gives
                    // blue.
                    if( ( ( (int)receiverStatus ) & ReceiverErrorMask ) == 0 )
                    {
                        return OkIcon;
                    }
                    else
                    {
                        return ReadyIcon;
                    }

                default:
                    if( launchStatus == LaunchStatus.LaserDiodeTripped )
                    {
                        return FaultyIcon;
                    }
                    // When not attached and not tripped, the white light is shown.
                    return ConnectionStatusIcon;
            }
        }

        /// <summary>
        /// Not supported.  A one-way binding.
        /// </summary>
        /// <param name="value">Not used.</param>
        /// <param name="targetTypes">Not used.</param>
        /// <param name="parameter">Not used.</param>
        /// <param name="culture">Not used.</param>
        /// <returns>Never returns.</returns>
        /// <exception cref="NotSupportedException">There is no way to convert back a status light.</exception>
        public object[] ConvertBack( object value, Type[] targetTypes, object parameter, System.Globalization.CultureInfo culture )
        {
            throw new NotSupportedException();
        }
    }
}
