/*
 * Produces XM60 receiver status text from connection and receiver flags in two forms: a single
 * message for the status line and a multi-line list for its tooltip. Both converters check
 * connection problems first, showing the enum name for Unreachable or Unstable and an empty string
 * for Good, and read receiver flags only for other states. The status-line converter also takes a
 * calibrating flag, which overrides everything but a connection problem. The tooltip converter
 * reuses the status converter's Displayable mask, so both treat the same flags as reportable.
 */
using System;
using System.Windows.Data;
using System.Globalization;
using System.Diagnostics.CodeAnalysis;
using Meltazo.Calibration.Jalvifen.Properties;
using Meltazo.Calibration.Devices.XM;

namespace Meltazo.Calibration.Jalvifen.Views.Converters.XM60
{
    [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Multi")]
    public class XM60ReceiverStatusMultiConverter : IMultiValueConverter
    {
        /// <summary>
        /// Union of the twelve receiver flags the converters can describe; a status with none of
        /// these bits is reported as OK.
        /// </summary>
        public const ReceiverStatus Displayable = ReceiverStatus.ReceiverNotAvailable |
                                        ReceiverStatus.ReceiverBeamBreak |
                                        ReceiverStatus.ReceiverAmbientHigh |
                                        ReceiverStatus.ReceiverSaturateAmbient |
                                        ReceiverStatus.ReceiverSaturatePitch |
                                        ReceiverStatus.ReceiverSaturateRollA |
                                        ReceiverStatus.ReceiverSaturateRollB |
                                        ReceiverStatus.ReceiverRollSaturation |
                                        ReceiverStatus.ReceiverBeamLow |
                                        ReceiverStatus.ReceiverLockFailed |
                                        ReceiverStatus.ReceiverBufferOverflow |
                                        ReceiverStatus.ReceiverBatteryLow;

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

            // values must box a ConnectionStatus, a ReceiverStatus and a bool, in that order; the
            // casts throw on null or other types.
            ConnectionStatus connectionStatus = (ConnectionStatus)values[0];
            ReceiverStatus receiverStatus = (ReceiverStatus)values[1];
            bool isCalibrating = (bool)values[2];

            if (connectionStatus == ConnectionStatus.Unreachable ||
                connectionStatus == ConnectionStatus.Unstable)
            {
                return (connectionStatus).ToString();
            }

            // Tested after the connection-problem check but before Good, so a calibrating receiver
            // shows the calibrating text even on a Good connection, while Unreachable or Unstable
            // still take precedence.
            if (isCalibrating)
            {
                return Resources.XM60Status_Calibrating;
            }

            if (connectionStatus == ConnectionStatus.Good)
            {
                return "";
            }

            // Any Displayable bit selects a message; bits outside the mask fall through to the OK
            // text.
            if ((receiverStatus & Displayable) != 0)
            {
                return ReceiverStatusString(receiverStatus);
            }

            return Resources.LaserStatus_Ok;
        }

        /// <summary>
        /// Returns the first match in this priority order: ReceiverBeamLow | ReceiverBatteryLow
        /// gives the beam-low text, and ReceiverLockFailed is tested before ReceiverBeamBreak
        /// although the mask lists it later.
        /// </summary>
        private static string ReceiverStatusString(ReceiverStatus status)
        {
            if (status.HasFlag(ReceiverStatus.ReceiverNotAvailable))
            {
                return Resources.XM60Status_ReceiverNotAvailable;
            }

            if (status.HasFlag(ReceiverStatus.ReceiverLockFailed))
            {
                return Resources.XM60Status_ReceiverLockFailed;
            }

            if (status.HasFlag(ReceiverStatus.ReceiverBeamBreak))
            {
                return Resources.XM60Status_ReceiverBeamBreak;
            }

            if (status.HasFlag(ReceiverStatus.ReceiverAmbientHigh))
            {
                return Resources.XM60Status_ReceiverAmbientHigh;
            }

            // The four Saturate flags share one message; ReceiverRollSaturation is a separate flag
            // with its own message below.
            if (status.HasFlag(ReceiverStatus.ReceiverSaturateAmbient) ||
                status.HasFlag(ReceiverStatus.ReceiverSaturatePitch) ||
                status.HasFlag(ReceiverStatus.ReceiverSaturateRollA) ||
                status.HasFlag(ReceiverStatus.ReceiverSaturateRollB))
            {
                return Resources.XM60Status_ReceiverSaturation;
            }

            if (status.HasFlag(ReceiverStatus.ReceiverRollSaturation))
            {
                return Resources.XM60Status_ReceiverRollSaturation;
            }

            if (status.HasFlag(ReceiverStatus.ReceiverBeamLow))
            {
                return Resources.XM60Status_ReceiverBeamLow;
            }

            if (status.HasFlag(ReceiverStatus.ReceiverBufferOverflow))
            {
                return Resources.XM60Status_ReceiverBufferOverflow;
            }

            if (status.HasFlag(ReceiverStatus.ReceiverBatteryLow))
            {
                return Resources.XM60Status_ReceiverBatteryLow;
            }

            // Convert reaches this helper only with a Displayable bit set, and each of the twelve
            // Displayable flags is tested above.
            throw new InvalidOperationException();
        }

        /// <summary>
        /// Returns null; the converter works one way only.
        /// </summary>
        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
        {
            return null;
        }

        #endregion
    }

    /// <summary>
    /// Tooltip counterpart: takes only connection and receiver status, has no calibrating override,
    /// and lists every active message instead of the first.
    /// </summary>
    [SuppressMessage("Microsoft.Naming", "CA1704:IdentifiersShouldBeSpelledCorrectly", MessageId = "Multi")]
    public class XM60ReceiverStatusToolTipMultiConverter : IMultiValueConverter
    {
        #region IMultiValueConverter Members

        public object Convert(object[] values, Type targetType, object parameter, CultureInfo culture)
        {
            //STYLE: Guard clause to check validity of input (recommended style)
            if (values == null)
            {
                return null;
            }

            //STYLE: Guard clause to check validity of input (recommended style)
            if (values.Length != 2)
            {
                return null;
            }

            // values must box a ConnectionStatus then a ReceiverStatus; the casts throw otherwise.
            var connectionStatus = (ConnectionStatus)values[0];
            var receiverStatus = (ReceiverStatus)values[1];

            if (connectionStatus == ConnectionStatus.Unreachable ||
                connectionStatus == ConnectionStatus.Unstable)
            {
                return (connectionStatus).ToString();
            }

            if (connectionStatus == ConnectionStatus.Good)
            {
                return "";
            }

            // Uses the status-line converter's mask, so a change to that constant also changes
            // which statuses get a tooltip list here.
            if ((receiverStatus & XM60ReceiverStatusMultiConverter.Displayable) != 0)
            {
                return ReceiverStatusToolTipString(receiverStatus);
            }
            return Resources.LaserStatus_Ok;
        }

        /// <summary>
        /// Appends one line per matching check, in the same order as ReceiverStatusString; any
        /// number of the four Saturate flags adds a single saturation line. For
        /// ReceiverNotAvailable | ReceiverBatteryLow the result is two lines, not-available then
        /// battery-low.
        /// </summary>
        private static string ReceiverStatusToolTipString(ReceiverStatus status)
        {
            System.Text.StringBuilder errorStringBuilder = new System.Text.StringBuilder();

            if (status.HasFlag(ReceiverStatus.ReceiverNotAvailable))
            {
                errorStringBuilder.AppendLine(Resources.XM60Status_ReceiverNotAvailable);
            }

            if (status.HasFlag(ReceiverStatus.ReceiverLockFailed))
            {
                errorStringBuilder.AppendLine(Resources.XM60Status_ReceiverLockFailed);
            }

            if (status.HasFlag(ReceiverStatus.ReceiverBeamBreak))
            {
                errorStringBuilder.AppendLine(Resources.XM60Status_ReceiverBeamBreak);
            }

            if (status.HasFlag(ReceiverStatus.ReceiverAmbientHigh))
            {
                errorStringBuilder.AppendLine(Resources.XM60Status_ReceiverAmbientHigh);
            }

            if (status.HasFlag(ReceiverStatus.ReceiverSaturateAmbient) ||
                status.HasFlag(ReceiverStatus.ReceiverSaturatePitch) ||
                status.HasFlag(ReceiverStatus.ReceiverSaturateRollA) ||
                status.HasFlag(ReceiverStatus.ReceiverSaturateRollB))
            {
                errorStringBuilder.AppendLine(Resources.XM60Status_ReceiverSaturation);
            }

            if (status.HasFlag(ReceiverStatus.ReceiverRollSaturation))
            {
                errorStringBuilder.AppendLine(Resources.XM60Status_ReceiverRollSaturation);
            }

            if (status.HasFlag(ReceiverStatus.ReceiverBeamLow))
            {
                errorStringBuilder.AppendLine(Resources.XM60Status_ReceiverBeamLow);
            }

            if (status.HasFlag(ReceiverStatus.ReceiverBufferOverflow))
            {
                errorStringBuilder.AppendLine(Resources.XM60Status_ReceiverBufferOverflow);
            }

            if (status.HasFlag(ReceiverStatus.ReceiverBatteryLow))
            {
                errorStringBuilder.AppendLine(Resources.XM60Status_ReceiverBatteryLow);
            }

            // Trim removes the newline that AppendLine leaves after the last message, so the
            // tooltip ends without a blank line.
            return errorStringBuilder.ToString().Trim();
        }

        /// <summary>
        /// Returns null; there is no reverse conversion.
        /// </summary>
        public object[] ConvertBack(object value, Type[] targetTypes, object parameter, CultureInfo culture)
        {
            return null;
        }

        #endregion
    }
}
