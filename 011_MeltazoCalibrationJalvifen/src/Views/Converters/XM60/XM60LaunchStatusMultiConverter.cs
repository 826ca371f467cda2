/*
 * Turns an XM60 connection status and launch status into one status string. Connection problems
 * win: Unreachable or Unstable show the enum name, Good shows an empty string, and only other
 * connection states look at the launch flags. Among those, any flag in Displayable selects a
 * single message by fixed priority; otherwise the OK text is returned.
 */
using System;
using System.Windows;
using System.Windows.Data;
using System.Globalization;
using System.Diagnostics.CodeAnalysis;
using Meltazo.Calibration.Jalvifen.Properties;
using Meltazo.Calibration.Devices.XM;

namespace Meltazo.Calibration.Jalvifen.Views.Converters.XM60
{
    [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Multi")]
    public class XM60LaunchStatusMultiConverter : IMultiValueConverter
    {
        /// <summary>
        /// Union of the nine launch flags that LaunchStatusString can name; a status with none of
        /// these bits is reported as OK.
        /// </summary>
        public const LaunchStatus Displayable = LaunchStatus.LaunchLaserError | LaunchStatus.LaunchDiodeTripped | LaunchStatus.LaunchPreheat |
                                        LaunchStatus.LaunchUnstable | LaunchStatus.LaunchBeamBreak | LaunchStatus.LaunchOverspeed | LaunchStatus.LaunchBeamLow |
                                        LaunchStatus.LaunchBadChecksum | LaunchStatus.LaunchBufferOverflow;

        #region IMultiValueConverter Members

        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            //STYLE: Guard clause to check validity of input (recommended style)
            if (values == null) return null;

            //STYLE: Guard clause to check validity of input (recommended style)
            if (values.Length != 3)
            {
                return null;
            }

            // values must box a ConnectionStatus, a LaunchStatus and an int, in that order; the
            // casts throw for null or other types.
            ConnectionStatus connectionStatus = (ConnectionStatus)values[0];
            LaunchStatus launchStatus = (LaunchStatus)values[1];
            int changeCount = (int)values[2];

            if (connectionStatus == ConnectionStatus.Unreachable ||
                connectionStatus == ConnectionStatus.Unstable)
            {
                return (connectionStatus).ToString();
            }

            // Good returns before the launch flags are read, so launch faults are not reported
            // while the connection is Good.
            if (connectionStatus == ConnectionStatus.Good)
            {
                return "";
            }

            if ((launchStatus & Displayable) != 0)
            {
                return LaunchStatusString(launchStatus);
            }

            return Resources.LaserStatus_Ok;
        }

        /// <summary>
        /// Returns the message for the first set flag in this order, not the order of Displayable:
        /// LaunchPreheat | LaunchBeamLow yields the preheat text, and BufferOverflow is tested
        /// before BadChecksum.
        /// </summary>
        private static string LaunchStatusString(LaunchStatus status)
        {
            if (status.HasFlag(LaunchStatus.LaunchLaserError))
            {
                return Resources.XM60Status_LaunchLaserError;
            }

            if (status.HasFlag(LaunchStatus.LaunchDiodeTripped))
            {
                return Resources.XM60Status_LaunchDiodeTripped;
            }

            if (status.HasFlag(LaunchStatus.LaunchPreheat))
            {
                return Resources.XM60Status_LaunchPreheat;
            }

            if (status.HasFlag(LaunchStatus.LaunchUnstable))
            {
                return Resources.XM60Status_LaunchUnstable;
            }

            if (status.HasFlag(LaunchStatus.LaunchBeamBreak))
            {
                return Resources.XM60Status_LaunchBeamBreak;
            }

            if (status.HasFlag(LaunchStatus.LaunchOverspeed))
            {
                return Resources.XM60Status_LaunchOverspeed;
            }

            if (status.HasFlag(LaunchStatus.LaunchBufferOverflow))
            {
                return Resources.XM60Status_LaunchBufferOverflow;
            }

            if (status.HasFlag(LaunchStatus.LaunchBadChecksum))
            {
                return Resources.XM60Status_LaunchBadChecksum;
            }

            if (status.HasFlag(LaunchStatus.LaunchBeamLow))
            {
                // Beam-low uses the shared LaserStatus_BeamLow resource rather than an XM60Status
                // one.
                return Resources.LaserStatus_BeamLow;
            }

            // Convert calls this only when a Displayable bit is set, and each of the nine
            // Displayable flags is tested above.
            throw new InvalidOperationException();
        }

        /// <summary>
        /// Returns null instead of converting back.
        /// </summary>
        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
        {
            return null;
        }

        #endregion
    }
}
